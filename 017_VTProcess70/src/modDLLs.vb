' Declares native entry points in two helper libraries and the Win32 mouse-tracking call, so
' managed code can call them as ordinary module members. Each library is loaded from its relative
' path on the first call to one of its entries, and that call fails if the file can't be found.
' Most entries take the same 32-bit DP value as their first argument, so one value is passed
' through the allocating, filling, reading and freeing calls. ByRef parameters are written back by
' the native side.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

Public Module modDLLs
#Region "APIs and Constants"

#Region "DP Declares (OTUtil)"
    Friend Declare Function GetPeriodDP Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal lPeriod As Integer, ByVal iCompression As Short) As Integer
    ''' <summary>
    ''' The Alias binds an export named with Long, because a VB.NET Integer is 32 bits, like the
    ''' older Long. The arguments run year, day, month, hour, minute, second, with the day ahead of
    ''' the month.
    ''' </summary>
    Friend Declare Function ConvertDateToInteger Lib "Dlls\OTUtil70.dll" Alias "ConvertDateToLong" (ByVal year As Short, ByVal mday As Short, ByVal month As Short, ByVal hour As Short, ByVal minute As Short, ByVal second As Short) As Integer
    ''' <summary>
    ''' Uses the same field order as ConvertDateToInteger, and the call fills in all six ByRef
    ''' Shorts.
    ''' </summary>
    Friend Declare Sub ConvertIntegerToDate Lib "Dlls\OTUtil70.dll" Alias "ConvertLongToDate" (ByVal lTime As Integer, ByRef year As Short, ByRef mday As Short, ByRef month As Short, ByRef hour As Short, ByRef minute As Short, ByRef second As Short)
    Friend Declare Function GetNumRec Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer) As Integer
#End Region

    ''' <summary>
    ''' The runtime wraps the returned COM interface pointer in a managed object, so the result can
    ''' be used directly as an IOTDP.
    ''' </summary>
    Friend Declare Function GetDPObject Lib "Dlls\OTUtil70.dll" Alias "GetDPObject" (ByVal DP As Integer) As VTBase70.IOTDP
    Friend Declare Function AddDPToChain Lib "Dlls\OTUtil70.dll" Alias "AddDPToChain" (ByVal newdp As Integer, ByVal chaindp As Integer) As Integer
    ''' <summary>
    ''' Dates arrive here as Date values, but SetDPFromArray takes them as Integer. The Boolean
    ''' bLocalTime is marshaled as a 4-byte Win32 BOOL.
    ''' </summary>
    Friend Declare Function AddBarsToDP Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short, ByVal aDate() As Date, ByVal aOpen() As Single, ByVal aHigh() As Single, ByVal aLow() As Single, ByVal aClose() As Single, ByVal aVolume() As Single, ByVal aOpenInt() As Single, ByVal nNumBars As Integer, ByVal bLocalTime As Boolean, ByRef nNumBarsAdded As Integer) As Integer


    'OTUtil constants could be in own module

    'Updates MinuteToday (ST) Old-school, Save global of dp, use like sDocument
    Friend Declare Function UpdateMinuteDP Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal arrTime() As Integer, ByVal arrPrices() As Single, ByVal arrVolume() As Single, ByVal nNumTicks As Short, ByRef nAdded As Short) As Boolean

    'Dlls\OTMain70.dll
    Friend Declare Sub ProcessDataPtrsVB Lib "Dlls\OTMain70.dll" (ByVal DP As Integer, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal lMarketDate As Integer, ByVal bLimitDataLoad As Integer, ByVal lMaxRecords As Integer, _
                                     ByVal nStartRec As Short, ByVal bPrimaryAnalysis As Integer, ByVal nATRPeriods As Short, ByVal bFilterData As Integer)
    'Dlls\OTMain70.dll

    Friend Declare Function CreateDPObject Lib "Dlls\OTUtil70.dll" (ByVal lDP As Integer, ByVal bSetTrendlines As Boolean, ByRef oDP As VTBase70.IOTDP, _
                            ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, _
                            ByVal dTickSize As Double, ByVal oDPMgr As VTBase70.IOTDPMgr, ByVal oCOTCommodityData As VTBase70.IOTCOTCommodityData, _
                            ByVal oSeasonalityData As VTBase70.IOTSeasonalityData) As Integer


    '-- Lib "Dlls\OTUtil70.dll"
    Friend Declare Function GetNumAlloc Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer) As Integer
    Friend Declare Sub FreeData Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer)
    Friend Declare Function AllocDataPtrsStruct Lib "Dlls\OTUtil70.dll" () As Integer
    Friend Declare Function AllocDataPtrs Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nNumRec As Integer) As Boolean
    ''' <summary>
    ''' Periodicity is a Byte here, while AddBarsToDP takes enuPeriodicity, so an enum value must be
    ''' converted and must fit in 0 to 255. nNumBars is a Short, so it can't exceed 32767.
    ''' </summary>
    Friend Declare Function ReduceData Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nPeriodicity As Byte, ByVal nCompression As Short, ByVal nNumBars As Short) As Boolean
    Friend Declare Function DPGrowArrays Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nAddRecs As Integer) As Boolean

    Friend Declare Sub FreeDataPtrsStruct Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer)
    'Dlls\OTUtil70.dll"
    Friend Declare Function ConvertTimeToRecord Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nTime As Integer) As Short
    'Dlls\OTUtil70.dll"
    Friend Declare Function GetDateOfRec Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nPeriodicity As Byte, ByVal iCompression As Short, ByVal nIndex As Short) As Integer
    ''' <summary>
    ''' Record indexes are Short here, so an index above 32767 can't be passed, even though
    ''' GetNumRec returns an Integer count.
    ''' </summary>
    Friend Declare Function GetDPData Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal NumRec As Short, ByRef lDate As Integer, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single) As Integer
    Friend Declare Function SetDPData Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal NumRec As Short, ByVal lDate As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) As Integer
    ''' <summary>
    ''' A Declare with no charset modifier marshals strings as ANSI, so sSymbol reaches the library
    ''' as a narrow string.
    ''' </summary>
    Friend Declare Sub SetDPFromArray Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal sSymbol As String, ByVal nPeriodicity As Byte, ByVal iCompression As Short, ByVal nNumRec As Short, ByVal oTP As VTBase70.INSTradePeriodPC, ByVal aDate() As Integer, ByVal aOpen() As Single, ByVal aHigh() As Single, ByVal aLow() As Single, ByVal aClose() As Single, ByVal aVolume() As Single, ByVal aOpenInt() As Single)
    Friend Declare Sub SetDPTP Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal oTP As VTBase70.INSTradePeriodPC)

    '
    ' not used or unnecessary
    '
    Friend Declare Sub SetDPObject Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal oDP As VTBase70.IOTDP)
    Friend Declare Sub SetDPPeriodicity Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nPeriodicity As Byte)
    Friend Declare Sub SetDPCompression Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal nCompression As Short)
    Friend Declare Sub SetDPSymbol Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer, ByVal SymbolId As String)
    Friend Declare Function GetDPTP Lib "Dlls\OTUtil70.dll" (ByVal DP As Integer) As VTBase70.INSTradePeriodPC

    ''' <summary>
    ''' Matches the Win32 TRACKMOUSEEVENT layout. cbSize must be set to the structure's size before
    ''' the call, 16 bytes for these four Integers, and hWnd is held as a 32-bit Integer.
    ''' </summary>
    Public Structure tTRACKMOUSEEVENT
        Dim cbSize As Integer
        Dim dwFlags As Integer
        Dim hWnd As Integer
        Dim dwHoverTime As Integer
    End Structure
    Public Const TME_HOVER As Integer = &H1
    Public Const TME_LEAVE As Integer = &H2
    Public Const TME_QUERY As Integer = &H40000000
    ''' <summary>
    ''' &amp;H80000000 fits an Integer only as its negative minimum, which the API reads as the
    ''' high-bit flag.
    ''' </summary>
    Public Const TME_CANCEL As Integer = &H80000000
    ''' <summary>
    ''' &amp;HFFFFFFFF is the Integer -1; placed in dwHoverTime, it asks the system for its default
    ''' hover delay.
    ''' </summary>
    Public Const HOVER_DEFAULT As Integer = &HFFFFFFFF
    ' the timer service (an alternate thread) times out and calls a custom event to signify
    ' the mouse has stayed in one spot for 1/2 second.. WM_MOUSELEAVE is sent instantly on MUCH more movement
    ' the WM_MOUSEHOVER message doesn't seem to follow through..
    Public Declare Function TrackMouseEvent Lib "user32" (ByRef tEventTrack As tTRACKMOUSEEVENT) As Integer

#End Region
End Module
