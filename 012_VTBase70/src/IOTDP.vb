' Holds one symbol's bar series at a periodicity and compression. It offers symbol details, whole
' price arrays, per-record accessors, attached INSCalculations objects, copies and ways to add or
' overwrite bars. Initialize receives the symbol, tick size, timeframe and the INSTradePeriodPC,
' IOTDPMgr, commodity and seasonality objects. TradePeriodPC returns an object of the same type as
' the oTradePeriod argument. Records are addressed by an Integer lRec, and FindRecordByDate and
' FindRecordByTBO each return an Integer.
Option Explicit On

<System.Runtime.InteropServices.Guid("1969EDA6-F6F4-4001-86A5-0410762AC395")> Public Interface IOTDP

    #Region "DP Initialization"
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)
    #End Region

    #Region "BarInfo"
    #Region "SymbolInfo"
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double
    ''' <summary>
    ''' InitialSize is the only writable member in this group. NumRec is read-only, and SetNumRec is
    ''' declared separately.
    ''' </summary>
    Property InitialSize() As Integer
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    ReadOnly Property NumRec() As Integer
    #End Region

    #Region "PriceData"
    ''' <summary>
    ''' These return whole arrays of Single, Date or Integer, while the accessors below read one
    ''' element per lRec.
    ''' </summary>
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrTBO() As Integer()
    ReadOnly Property ArrOpenInt() As Single()
    #End Region

    #Region "BarInfo Accessors"
    ''' <summary>
    ''' As the Default property, Open lets callers write oDP(lRec) for oDP.Open(lRec), so oDP(5)
    ''' reads the Open of record 5.
    ''' </summary>
    Default ReadOnly Property Open(ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' TBO is the only writable per-record member, so a bar's TBO can change without its prices
    ''' being rewritten.
    ''' </summary>
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    #End Region
    #End Region

    #Region "Calculations"
    Property ProfitData() As IProfitData
    ReadOnly Property Dirty() As Boolean
    #End Region

    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    ''' <summary>
    ''' Unlike the INSTradePeriodPC versions, these conversions take their own periodicity and
    ''' compression.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    #Region "Calculations"
    ''' <summary>
    ''' Calculations are INSCalculations objects found by a string identifier, and
    ''' UpdateCalculations takes only a start record.
    ''' </summary>
    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    Sub UpdateCalculations(ByVal lStartRec As Integer)
    ''' <summary>
    ''' Selects a calculation by enuDPCalculationType and enuTerm and takes its parameters ByRef as
    ''' a Single array.
    ''' </summary>
    Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations
    #End Region

    #Region "Copy Objects"
    ''' <summary>
    ''' Copy has two overloads: one with no arguments and one taking nNumRec.
    ''' </summary>
    Function Copy() As IOTDP
    Function Copy(ByVal nNumRec As Integer) As IOTDP
    #End Region

    #Region "Public Read/Write Property Methods"
    ''' <summary>
    ''' Takes one bar's fields and a bLastBar flag, whereas SetPriceArr takes whole arrays.
    ''' </summary>
    Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
    ''' <summary>
    ''' GetDP, GetDPEx and GetDPExEx each return another IOTDP. The Ex forms name the symbol
    ''' explicitly, and GetDPExEx adds bKeepReference, as IOTDPMgr.GetDPExEx does.
    ''' </summary>
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP

    ''' <summary>
    ''' Takes lNumRec and seven ByRef arrays but no TBO array; TBO values go through SetArrTBO.
    ''' </summary>
    Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Integer)
    ''' <summary>
    ''' SetPrice and SetDate take lNumRec first, followed by single values rather than arrays.
    ''' </summary>
    Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)

    Function GetSymbolObject() As INSSymbol
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Returns an Integer for a market date and an enuPivotPointType.
    ''' </summary>
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
    #End Region

End Interface
