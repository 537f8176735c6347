Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>
''' COM identity of the optionable interface. The GUID and the member order must stay fixed for COM
''' callers.
''' </summary>
<GuidAttribute("83E7B178-D0C4-49BE-B8C2-F35F7D1B0A39")> _
Public Interface IOptionable

    ' Optionable support status
    Property SupportsOptions() As Boolean

    ' Data for calls, puts
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

    ' The field to use as the primary sort key.
    Enum enuSortingField
        ''' <summary>
        ''' With no explicit values, Default is 0, InTheMoney is 1 and Customized is 2. Inserting a
        ''' member shifts every value after it.
        ''' </summary>
        [Default]
        InTheMoney
        Customized
    End Enum

    ' Offset types to measure money ITM or OTM.
    Enum enuMoneyOffset
        ''' <summary>
        ''' With no explicit values, enuStrike is 0, enuATR is 1 and enuPoints is 2. Reordering
        ''' changes the numbers callers pass.
        ''' </summary>
        enuStrike
        enuATR
        enuPoints
    End Enum


    ' Sorting property for the Chain.
    Property SortField() As enuSortingField

    ' Read-only flag, true if the class has chain records.
    ReadOnly Property HasChain() As Boolean

    ' Returns the start date of the historical options data.
    ReadOnly Property HistoryStartDate() As Date
    ''' <summary>
    ''' The rate and volatility come back through the two ByRef arguments, and the Boolean is the
    ''' call's result.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, _
                            ByVal fStockPrice As Single, ByRef fInterestRate As Single, _
                            ByRef fImpliedVolatility As Single) As Boolean

    ''' <summary>
    ''' Takes only a date, so it gives one figure for the underlier rather than one per contract.
    ''' </summary>
    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single

    ''' <summary>
    ''' The five arguments pick one contract on one date: the date, call or put, strike, expiration
    ''' and stock price.
    ''' </summary>
    Function ImpliedVolatility(ByVal dOnDate As Date, _
                               ByVal bCall As Boolean, _
                               ByVal fStrikePrice As Single, _
                               ByVal dExpirationDate As Date, _
                               ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' Takes the same five contract arguments as ImpliedVolatility.
    ''' </summary>
    Function OptionPrice(ByVal dOnDate As Date, _
                         ByVal bCall As Boolean, _
                         ByVal fStrikePrice As Single, _
                         ByVal dExpirationDate As Date, _
                         ByVal fStockPrice As Single) As Single

    ' Loading historical option chain
    Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), _
                      ByVal oPutList As SortedList(Of Date, IOption()))

    ' Custom sort function with the 'lastprice' if the symbol
    ' doesn't have a live quote to make an accurate ITM determination.
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

    ' Call this to sort the historical chain after being loaded.
    Sub SortHistorical()

    ''' <summary>
    ''' Counterpart of LoadHistChain.
    ''' </summary>
    Sub ClearHistChain()

    ' Return the index of the given option contract.
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

    ' Return the exact spec'ed contract.
    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    ' Return a historical contract
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    ' Build a contract by feeding a symbol name.
    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

    '   Arguements:
    '       *fAmount is a relative amount, relative to the 'offset type' specified.
    '       where can fAmount = 1 or 2 etc:
    '       *bITM selects ITM or OTM options
    '       *Offset select the offset type, a currency value, a number of strikes or a number of ATRs
    '       *bCall true for calls, false for puts
    '       *fStockPrice is the price to measure the ITM/OTM value from, typically the stocks last price
    Function GetContractsByInTheMoney(ByVal fAmount As Single, _
                                      ByVal bITM As Boolean, _
                                      ByVal nMoneyOffset As enuMoneyOffset, _
                                      ByVal nOffsetToCurrentExpDate As Integer, _
                                      ByVal nMonthIncrement As Integer, _
                                      ByVal bCall As Boolean, _
                                      ByVal fStockPrice As Single, _
                                      ByVal dDate As Date, _
                                      ByVal sUnderlyerSymbol As String) As IOptionContract

    ' Returns the option chain sorted by date with a list of IOptionContract
    ' records.  The bCall flag selects the calls or puts for that date.
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

    ' Returns the option chain sorted by date with a list of IOptionContract
    ' records.  The bCall flag selects the calls or puts for that date.
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

    ' The underlying's symbol, and the time the data was last updated.
    ReadOnly Property Symbol() As String
    Property Updated() As Date

    ' Filling the real chain: empty it, then add each contract that is a valid option of the underlying.
    Sub ClearChain()
    Sub AddContract(ByVal oContract As IOptionContract)
    Function IsValidOption(ByVal oOption As IOption) As Boolean
    ' Add a contract to the historical chain.
    Sub AddHistContract(ByVal oContract As IOptionContract)
    ' Look a contract of the real chain up by its symbol.
    Function TryGetContract(ByVal sSymbol As String, ByRef oContract As IOptionContract) As Boolean

    ' Filling the IV history: records in ascending date order between Begin and End.
    Sub BeginAddHistory()
    Sub AddHistoryRecord(ByVal tRecord As TypeOptionableHistoryRecord)
    Sub EndAddHistory()

    ' Read and write the chain file.
    Sub Load(ByVal sFile As String)
    Sub Save(ByVal sFile As String)

End Interface
