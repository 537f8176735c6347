' Extends the price-series provider with the IOTDP interface, adding bar and array writing, TBO
' values, calculations, copying and data trimming. Many IOTDP members are private wrappers that
' forward to an abstract member inherited from CNSDPBase or declared below. As a result, derived
' classes implement one public member and both interfaces use it. Some wrappers cast interface
' arguments to concrete base classes before forwarding, and the GetDP wrappers cast results to
' IOTDP, so the objects passed and returned must derive from or implement those types. The two
' Copy entry points add error logging around the abstract overloads.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Partial Public MustInherit Class COTDPBase
    Inherits CNSDPBase
    Implements IOTDP

#Region " Inner Interface "
    'explicit interface implementation
    Private ReadOnly Property IOTDP_ArrClose() As Single() Implements IOTDP.ArrClose
        Get
            ' These array wrappers mirror those in CNSDPBase but serve IOTDP; the same abstract
            ' Arr members back both interfaces.
            Return ArrClose()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrDate() As Date() Implements IOTDP.ArrDate
        Get
            Return ArrDate()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrHigh() As Single() Implements IOTDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrLow() As Single() Implements IOTDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrOpen() As Single() Implements IOTDP.ArrOpen
        Get
            Return ArrOpen()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrVolume() As Single() Implements IOTDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrOpenInt() As Single() Implements IOTDP.ArrOpenInt
        Get
            Return ArrOpenInt
        End Get
    End Property
    ''' <summary>
    ''' ProfitData is read and written through the abstract property, so IOTDP callers can replace
    ''' the profit data object.
    ''' </summary>
    Private Property IOTDP_ProfitData() As IProfitData Implements IOTDP.ProfitData
        Get
            Return ProfitData
        End Get
        Set(ByVal Value As IProfitData)
            ProfitData = Value
        End Set
    End Property
#End Region

#Region " External Interface "
    Private ReadOnly Property IOTDP_Close(ByVal nRec As Integer) As Single Implements IOTDP.Close
        Get
            ' These wrappers pass nRec and the other arguments unchanged and return the abstract
            ' member's value as is.
            Return Close(nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_Compression() As Short Implements IOTDP.Compression
        Get
            Return Compression
        End Get
    End Property
    Private ReadOnly Property IOTDP_Country() As String Implements IOTDP.Country
        Get
            Return Country
        End Get
    End Property
    Private ReadOnly Property IOTDP_Date(ByVal nRec As Integer) As Date Implements IOTDP.[Date]
        Get
            Return [Date](nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_Exchange() As String Implements IOTDP.Exchange
        Get
            Return Exchange
        End Get
    End Property
    Private ReadOnly Property IOTDP_TickSize() As Double Implements IOTDP.TickSize
        Get
            Return TickSize
        End Get
    End Property
    Private Function IOTDP_FindRecordByDate(ByVal dDate As Date) As Integer Implements IOTDP.FindRecordByDate
        Return FindRecordByDate(dDate)
    End Function
    Private Function IOTDP_GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDP
        ' GetDP returns a CNSDPBase, which has to be cast. The call throws InvalidCastException if
        ' the derived class returns a provider that does not implement IOTDP, and a Nothing result
        ' passes through as Nothing.
        Return CType(GetDP(nType, nPeriodicity, nCompression), IOTDP)
    End Function
    Private Function IOTDP_GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDPEx
        Return CType(GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression), IOTDP)
    End Function
    Private Function IOTDP_GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDP.GetDPExEx
        Return CType(GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference), IOTDP)
    End Function
    Private ReadOnly Property IOTDP_High(ByVal nRec As Integer) As Single Implements IOTDP.High
        Get
            Return High(nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_Low(ByVal nRec As Integer) As Single Implements IOTDP.Low
        Get
            Return Low(nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_Open(ByVal nRec As Integer) As Single Implements IOTDP.Open
        Get
            Return Open(nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_Periodicity() As enuPeriodicity Implements IOTDP.Periodicity
        Get
            Return Periodicity
        End Get
    End Property
    Private ReadOnly Property IOTDP_Symbol() As String Implements IOTDP.Symbol
        Get
            Return Symbol
        End Get
    End Property
    Private ReadOnly Property IOTDP_SymbolType() As enuSymbolType Implements IOTDP.SymbolType
        Get
            Return SymbolType
        End Get
    End Property
    Private ReadOnly Property IOTDP_Volume(ByVal nRec As Integer) As Single Implements IOTDP.Volume
        Get
            Return Volume(nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_OpenInt(ByVal nRec As Integer) As Single Implements IOTDP.OpenInt
        Get
            Return OpenInt(nRec)
        End Get
    End Property
    Private ReadOnly Property IOTDP_NumRec() As Integer Implements IOTDP.NumRec
        Get
            Return NumRec
        End Get
    End Property
    Private Sub IOTDP_AddCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.AddCalculation
        ' The interface argument is cast to CCalculationsBase, so only calculations derived from
        ' that class can be added or removed through IOTDP; any other implementation throws
        ' InvalidCastException.
        AddCalculation(CType(oCalculation, CCalculationsBase))
    End Sub
    Private Function IOTDP_GetCalculation(ByVal sIdentifier As String) As INSCalculations Implements IOTDP.GetCalculation
        ' The CCalculationsBase result is returned as INSCalculations without a cast.
        Return GetCalculation(sIdentifier)
    End Function
    Private Function IOTDP_GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations Implements IOTDP.GetDPCalculation
        ' afParam is ByRef on both levels, so changes the derived class makes to the array reach
        ' the caller.
        Return GetDPCalculation(nType, nTerm, afParam)
    End Function
    Private Sub IOTDP_Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData) Implements IOTDP.Initialize
        ' The COT commodity and seasonality objects are cast to their concrete base classes, while
        ' the trade period and data manager pass through as interfaces.
        Initialize(sSymbol, sCountry, sExchange, nSymbolType, dTickSize, nPeriodicity, nCompression, oTradePeriod, oDPMgr, CType(oCOTCmdtyData, CCOTCommodityDataBase), CType(oSeasonalityData, CSeasonalityBase))
    End Sub
    Private Sub IOTDP_RemoveCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.RemoveCalculation
        RemoveCalculation(CType(oCalculation, CCalculationsBase))
    End Sub

#End Region

#Region " Internal functions - available to users (internal export)"

#Region " Write Methods "
    ''' <summary>
    ''' AddBar receives both the date and its lTBO value, plus open, high, low, close, volume, open
    ''' interest and a bLastBar flag.
    ''' </summary>
    Public MustOverride Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean) Implements IOTDP.AddBar
    ''' <summary>
    ''' AddCalculation takes the concrete class, so IOTDP reaches it only through the casting
    ''' wrapper above, while CalculationExist is bound directly.
    ''' </summary>
    Public MustOverride Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Function CalculationExist(ByVal sIdentifier As String) As Boolean Implements IOTDP.CalculationExist
    ''' <summary>
    ''' Both conversions take as arguments the periodicity and compression to convert for.
    ''' </summary>
    Public MustOverride Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IOTDP.ConvertDateToTBO
    Public MustOverride Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTDP.ConvertTBOToDate
    Public MustOverride ReadOnly Property Dirty() As Boolean Implements IOTDP.Dirty

#End Region

#Region " Copy Method "
    ''' <summary>
    ''' One overload takes no argument and the other a record count nNumRec; neither is bound to
    ''' IOTDP directly.
    ''' </summary>
    Public MustOverride Function Copy() As IOTDP
    Public MustOverride Function Copy(ByVal nNumRec As Integer) As IOTDP

    ''' <summary>
    ''' Copy2 implements the parameterless IOTDP.Copy by calling the abstract Copy. When the filter
    ''' accepts an exception, it is logged and Nothing is returned.
    ''' </summary>
    Public Function Copy2() As IOTDP Implements IOTDP.Copy
        Dim sNativeStackInfo As String = String.Empty

        Try
            Return Copy()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sNativeStackInfo), False)
        End Try
    End Function

    ''' <summary>
    ''' Copy1 does the same for the IOTDP.Copy overload that takes a record count.
    ''' </summary>
    Public Function Copy1(ByVal nNumRec As Integer) As IOTDP Implements IOTDP.Copy
        Dim sNativeStackInfo As String = String.Empty

        Try
            Return Copy(nNumRec)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sNativeStackInfo), False)
        End Try
    End Function

#End Region

#Region " Read Methods"
#Region " Arrays "
    ''' <summary>
    ''' ArrTBO is the TBO counterpart of the other Arr members. FindRecordByTBO maps a TBO value to
    ''' a record position, as FindRecordByDate does for dates.
    ''' </summary>
    Public MustOverride ReadOnly Property ArrTBO() As Integer() Implements IOTDP.ArrTBO
#End Region
    Public MustOverride Function FindRecordByTBO(ByVal lTBO As Integer) As Integer Implements IOTDP.FindRecordByTBO
    ''' <summary>
    ''' GetCalculation returns a calculation by identifier string; GetDPCalculation returns one by
    ''' type, term and parameter array.
    ''' </summary>
    Public MustOverride Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
    Public MustOverride Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
    ''' <summary>
    ''' Initialize sets the symbol, tick size, periodicity, compression and helper objects in one
    ''' call; IOTDP reaches it through the casting wrapper above.
    ''' </summary>
    Public MustOverride Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase)
    Public MustOverride Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Sub RemoveCalculations(ByVal bIncludeNative As Boolean) Implements IOTDP.RemoveCalculations
    Public MustOverride Property TBO(ByVal nRec As Integer) As Integer Implements IOTDP.TBO
    Public MustOverride ReadOnly Property TradePeriodPC() As INSTradePeriodPC Implements IOTDP.TradePeriodPC
    Public MustOverride Sub UpdateCalculations(ByVal lStartRec As Integer) Implements IOTDP.UpdateCalculations

#End Region

#Region " Write Methods "
    ''' <summary>
    ''' The array setters take their arrays ByRef. SetPriceArr passes a record count lNumRec with
    ''' seven parallel arrays for open, high, low, close, volume, date and open interest.
    ''' </summary>
    Public MustOverride Sub SetArrTBO(ByRef alTBO() As Integer) Implements IOTDP.SetArrTBO
    Public MustOverride Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date) Implements IOTDP.SetDate
    Public MustOverride Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) Implements IOTDP.SetPrice
    Public MustOverride Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) Implements IOTDP.SetPriceArr
    Public MustOverride Sub SetNumRec(ByVal lNumRec As Integer) Implements IOTDP.SetNumRec
    ''' <summary>
    ''' From ProcessDP to UpdateCOTData, only GetSymbolObject and SetSymbol carry an IOTDP binding;
    ''' the rest are reachable only through this class and its descendants.
    ''' </summary>
    Public MustOverride Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
    ''' <summary>
    ''' COTCmdtyData and SeasonalityData return the same concrete classes that Initialize accepts.
    ''' </summary>
    Public MustOverride Function COTCmdtyData() As CCOTCommodityDataBase
    Public MustOverride Function SeasonalityData() As CSeasonalityBase
    Public MustOverride Function GetSymbolObject() As INSSymbol Implements IOTDP.GetSymbolObject
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTDP.SetSymbol
    Public MustOverride Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)

#End Region

    ''' <summary>
    ''' GetPivotPointForDate returns an Integer for a market date and pivot point type and is bound
    ''' to IOTDP.
    ''' </summary>
    Public MustOverride Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer Implements IOTDP.GetPivotPointForDate
    ''' <summary>
    ''' GetDPMgr and AdjustDPDataWithPriceModifier have no IOTDP binding.
    ''' </summary>
    Public MustOverride Function GetDPMgr() As IOTDPMgr
    Public MustOverride Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)

    ''' <summary>
    ''' The two Reduce functions take a cut-off date and report their outcome as a Boolean; neither
    ''' is bound to IOTDP.
    ''' </summary>
    Public MustOverride Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
    Public MustOverride Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean

    ''' <summary>
    ''' InitialSize is readable and writable through IOTDP as well as directly.
    ''' </summary>
    Public MustOverride Property InitialSize() As Integer Implements IOTDP.InitialSize

#End Region

End Class
