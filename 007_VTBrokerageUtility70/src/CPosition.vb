Option Strict Off
Option Explicit On

Imports System.IO
Imports VTBase70

''' <summary>
''' A position of an account: the symbol, its entry and exit, quantities and profit, and the
''' transactions (fills) that made it.
''' </summary>
Public Class CPosition
    Implements IPosition

    ''' <summary>
    ''' Fills in the order they were added. The zero-based index used by Transaction,
    ''' EditTransaction and DeleteTransaction is a place in this list, and ToBinary writes the fills
    ''' in this order.
    ''' </summary>
    Private ReadOnly matTransactions As New Generic.List(Of IPosition.TypePositionTransaction)

    Public Property AccountName() As String Implements IPosition.AccountName
    Public Property Symbol() As String Implements IPosition.Symbol
    Public Property Country() As String Implements IPosition.Country
    Public Property Exchange() As String Implements IPosition.Exchange
    Public Property SymbolType() As enuSymbolType Implements IPosition.SymbolType
    Public Property UnderlyerSymbol() As String Implements IPosition.UnderlyerSymbol
    Public Property UnderlyerCountry() As String Implements IPosition.UnderlyerCountry
    Public Property UnderlyerExchange() As String Implements IPosition.UnderlyerExchange
    Public Property UnderlyerSymbolType() As enuSymbolType Implements IPosition.UnderlyerSymbolType
    Public Property ManagerID() As String Implements IPosition.ManagerID
    Public Property OptionContract() As IOption Implements IPosition.OptionContract
    Public Property PriceFactor() As Double Implements IPosition.PriceFactor
    Public Property Margin() As Double Implements IPosition.Margin
    Public Property Advisor() As Integer Implements IPosition.Advisor
    Public Property Memo() As String Implements IPosition.Memo
    Public Property Periodicity() As enuPeriodicity Implements IPosition.Periodicity
    Public Property Compression() As Short Implements IPosition.Compression
    Public Property EntryDate() As Date Implements IPosition.EntryDate
    Public Property ExitDate() As Date Implements IPosition.ExitDate
    Public Property EntryPrice() As Double Implements IPosition.EntryPrice
    Public Property ExitPrice() As Double Implements IPosition.ExitPrice
    Public Property BarEntryDate() As Date Implements IPosition.BarEntryDate
    Public Property BarExitDate() As Date Implements IPosition.BarExitDate
    Public Property LastPrice() As Double Implements IPosition.LastPrice
    Public Property AggregateQuantity() As Single Implements IPosition.AggregateQuantity
    Public Property CloseableQuantity() As Single Implements IPosition.CloseableQuantity
    Public Property PendingBuyQuantity() As Single Implements IPosition.PendingBuyQuantity
    Public Property PendingSellQuantity() As Single Implements IPosition.PendingSellQuantity
    Public Property BarsInTrade() As Integer Implements IPosition.BarsInTrade
    Public Property CurrentPL() As Double Implements IPosition.CurrentPL
    Public Property RealizedPL() As Double Implements IPosition.RealizedPL
    Public Property CurrentCommission() As Double Implements IPosition.CurrentCommission

    Public ReadOnly Property NumTransactions() As Integer Implements IPosition.NumTransactions
        Get
            Return matTransactions.Count
        End Get
    End Property

    ''' <summary>
    ''' Zero-based. An index below 0, or one not less than NumTransactions, makes the list throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Transaction(ByVal nIndex As Integer) As IPosition.TypePositionTransaction Implements IPosition.Transaction
        Get
            Return matTransactions(nIndex)
        End Get
    End Property

    Public ReadOnly Property Transactions() As IPosition.TypePositionTransaction() Implements IPosition.Transactions
        Get
            ' Each call builds a new array, so changing or sorting it leaves the position's own
            ' list as it is.
            Return matTransactions.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Builds one transaction from its parts. AddTransaction, EditTransaction and FromBinary all go
    ''' through it, so the fields are filled the same way on each path.
    ''' </summary>
    Private Shared Function MakeTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double) As IPosition.TypePositionTransaction
        Dim tTransaction As IPosition.TypePositionTransaction
        tTransaction.sOrderNumber = sOrderNumber
        tTransaction.dTransDate = dTransDate
        tTransaction.nOrderAction = nOrderAction
        tTransaction.nOrderType = nOrderType
        tTransaction.fQuantity = fQuantity
        tTransaction.dPrice = dPrice
        tTransaction.dCommission = dCommission
        tTransaction.dAmount = dAmount
        Return tTransaction
    End Function

    Public Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double) Implements IPosition.AddTransaction
        ' Appends at the end, so the new fill gets index NumTransactions - 1. Nothing is checked,
        ' and the same order number can appear more than once.
        matTransactions.Add(MakeTransaction(sOrderNumber, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dAmount))
    End Sub

    Public Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double) Implements IPosition.EditTransaction
        ' Replaces the whole entry at that index, so every field must be passed again, even
        ' unchanged ones. The index must already exist, because the list is not grown here.
        matTransactions(nTransNumber) = MakeTransaction(sOrderNumber, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dAmount)
    End Sub

    Public Sub DeleteTransaction(ByVal nTransNumber As Integer) Implements IPosition.DeleteTransaction
        ' Later transactions move down by one, so an index kept from before the delete now points
        ' at the next fill. When removing several, deleting from the highest index down keeps the
        ' remaining indexes valid.
        matTransactions.RemoveAt(nTransNumber)
    End Sub

    ''' <summary>
    ''' Positions order by account, symbol, country, exchange, type and entry date; 0 is the same
    ''' position.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oOther As IPosition = TryCast(oObject, IPosition)
        ' TryCast gives Nothing for an object that does not implement IPosition, so such an object
        ' gets -1 instead of an exception.
        If oOther Is Nothing Then Return -1
        ' Each key is consulted only while all earlier keys tie. Strings compare ordinally without
        ' case, so "acct" and "ACCT" tie and the symbols decide. String.Compare puts a Nothing
        ' string before any other string.
        CompareTo = String.Compare(AccountName, oOther.AccountName, StringComparison.OrdinalIgnoreCase)
        If CompareTo = 0 Then CompareTo = String.Compare(Symbol, oOther.Symbol, StringComparison.OrdinalIgnoreCase)
        If CompareTo = 0 Then CompareTo = String.Compare(Country, oOther.Country, StringComparison.OrdinalIgnoreCase)
        If CompareTo = 0 Then CompareTo = String.Compare(Exchange, oOther.Exchange, StringComparison.OrdinalIgnoreCase)
        ' The enum and date keys use their own CompareTo, so symbol types order by their numeric
        ' values and entry dates by time.
        If CompareTo = 0 Then CompareTo = SymbolType.CompareTo(oOther.SymbolType)
        ' Two positions of the same account and underlyer opened at different times compare as
        ' different; only an identical entry date as well gives 0.
        If CompareTo = 0 Then CompareTo = EntryDate.CompareTo(oOther.EntryDate)
    End Function

    ''' <summary>
    ''' A new CPosition filled through CopyProperties, so it gets its own transaction list. Only the
    ''' reference to the option contract is assigned, so the clone refers to the same option
    ''' contract object.
    ''' </summary>
    Public Function Clone() As IPosition Implements IPosition.Clone
        Dim oClone As New CPosition
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    ''' <summary>
    ''' Takes the source's properties and transactions.
    ''' </summary>
    Public Sub CopyProperties(ByVal oPositionSource As IPosition) Implements IPosition.CopyProperties
        ' The source can be any IPosition, not only a CPosition, because every property is read
        ' through the interface.
        AccountName = oPositionSource.AccountName
        Symbol = oPositionSource.Symbol
        Country = oPositionSource.Country
        Exchange = oPositionSource.Exchange
        SymbolType = oPositionSource.SymbolType
        UnderlyerSymbol = oPositionSource.UnderlyerSymbol
        UnderlyerCountry = oPositionSource.UnderlyerCountry
        UnderlyerExchange = oPositionSource.UnderlyerExchange
        UnderlyerSymbolType = oPositionSource.UnderlyerSymbolType
        ManagerID = oPositionSource.ManagerID
        OptionContract = oPositionSource.OptionContract
        PriceFactor = oPositionSource.PriceFactor
        Margin = oPositionSource.Margin
        Advisor = oPositionSource.Advisor
        Memo = oPositionSource.Memo
        Periodicity = oPositionSource.Periodicity
        Compression = oPositionSource.Compression
        EntryDate = oPositionSource.EntryDate
        ExitDate = oPositionSource.ExitDate
        EntryPrice = oPositionSource.EntryPrice
        ExitPrice = oPositionSource.ExitPrice
        BarEntryDate = oPositionSource.BarEntryDate
        BarExitDate = oPositionSource.BarExitDate
        LastPrice = oPositionSource.LastPrice
        AggregateQuantity = oPositionSource.AggregateQuantity
        CloseableQuantity = oPositionSource.CloseableQuantity
        PendingBuyQuantity = oPositionSource.PendingBuyQuantity
        PendingSellQuantity = oPositionSource.PendingSellQuantity
        BarsInTrade = oPositionSource.BarsInTrade
        CurrentPL = oPositionSource.CurrentPL
        RealizedPL = oPositionSource.RealizedPL
        CurrentCommission = oPositionSource.CurrentCommission
        ' Clearing first makes the source's fills replace the existing ones rather than add to
        ' them. The source's Transactions gives an array, so the two lists stay separate and later
        ' adds or deletes on one do not show in the other.
        matTransactions.Clear()
        matTransactions.AddRange(oPositionSource.Transactions)
    End Sub

    ''' <summary>
    ''' Writes the position and its transactions (its option contract is not written).
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IPosition.ToBinary
        ' The field order here is the stream format: FromBinary reads the same fields in the same
        ' order and widths, so adding, removing or moving a field must change both methods. A
        ' Nothing string is written as an empty one, so it reads back as an empty string, not
        ' Nothing.
        oWriter.Write(If(AccountName, String.Empty))
        oWriter.Write(If(Symbol, String.Empty))
        oWriter.Write(If(Country, String.Empty))
        oWriter.Write(If(Exchange, String.Empty))
        ' Enums are written as 32-bit integers and read back with ReadInt32 and a cast.
        oWriter.Write(CInt(SymbolType))
        oWriter.Write(If(UnderlyerSymbol, String.Empty))
        oWriter.Write(If(UnderlyerCountry, String.Empty))
        oWriter.Write(If(UnderlyerExchange, String.Empty))
        oWriter.Write(CInt(UnderlyerSymbolType))
        oWriter.Write(If(ManagerID, String.Empty))
        oWriter.Write(PriceFactor)
        oWriter.Write(Margin)
        oWriter.Write(Advisor)
        oWriter.Write(If(Memo, String.Empty))
        oWriter.Write(CInt(Periodicity))
        ' Compression is a Short, so it takes two bytes and is read back with ReadInt16.
        oWriter.Write(Compression)
        ' Date.ToBinary packs the ticks and the DateTime kind into one 64-bit value, which
        ' Date.FromBinary turns back into the same date and kind.
        oWriter.Write(EntryDate.ToBinary)
        oWriter.Write(ExitDate.ToBinary)
        oWriter.Write(EntryPrice)
        oWriter.Write(ExitPrice)
        oWriter.Write(BarEntryDate.ToBinary)
        oWriter.Write(BarExitDate.ToBinary)
        oWriter.Write(LastPrice)
        ' The quantities are Singles, so each takes four bytes and is read with ReadSingle.
        oWriter.Write(AggregateQuantity)
        oWriter.Write(CloseableQuantity)
        oWriter.Write(PendingBuyQuantity)
        oWriter.Write(PendingSellQuantity)
        oWriter.Write(BarsInTrade)
        oWriter.Write(CurrentPL)
        oWriter.Write(RealizedPL)
        oWriter.Write(CurrentCommission)
        ' The count comes before the records so that FromBinary knows how many to read. With no
        ' transactions, only this 0 is written.
        oWriter.Write(matTransactions.Count)
        For Each tTransaction As IPosition.TypePositionTransaction In matTransactions
            oWriter.Write(If(tTransaction.sOrderNumber, String.Empty))
            oWriter.Write(tTransaction.dTransDate.ToBinary)
            oWriter.Write(CInt(tTransaction.nOrderAction))
            oWriter.Write(CInt(tTransaction.nOrderType))
            oWriter.Write(tTransaction.fQuantity)
            oWriter.Write(tTransaction.dPrice)
            oWriter.Write(tTransaction.dCommission)
            oWriter.Write(tTransaction.dAmount)
        Next tTransaction
    End Sub

    ''' <summary>
    ''' Reads what ToBinary wrote, field for field. OptionContract is not in the stream, so it keeps
    ''' the value this object had before the call. A stream that ends early makes the reader throw
    ''' EndOfStreamException, and the fields read up to that point stay set.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As BinaryReader) Implements IPosition.FromBinary
        AccountName = oReader.ReadString()
        Symbol = oReader.ReadString()
        Country = oReader.ReadString()
        Exchange = oReader.ReadString()
        SymbolType = CType(oReader.ReadInt32(), enuSymbolType)
        UnderlyerSymbol = oReader.ReadString()
        UnderlyerCountry = oReader.ReadString()
        UnderlyerExchange = oReader.ReadString()
        UnderlyerSymbolType = CType(oReader.ReadInt32(), enuSymbolType)
        ManagerID = oReader.ReadString()
        PriceFactor = oReader.ReadDouble()
        Margin = oReader.ReadDouble()
        Advisor = oReader.ReadInt32()
        Memo = oReader.ReadString()
        Periodicity = CType(oReader.ReadInt32(), enuPeriodicity)
        Compression = oReader.ReadInt16()
        EntryDate = Date.FromBinary(oReader.ReadInt64())
        ExitDate = Date.FromBinary(oReader.ReadInt64())
        EntryPrice = oReader.ReadDouble()
        ExitPrice = oReader.ReadDouble()
        BarEntryDate = Date.FromBinary(oReader.ReadInt64())
        BarExitDate = Date.FromBinary(oReader.ReadInt64())
        LastPrice = oReader.ReadDouble()
        AggregateQuantity = oReader.ReadSingle()
        CloseableQuantity = oReader.ReadSingle()
        PendingBuyQuantity = oReader.ReadSingle()
        PendingSellQuantity = oReader.ReadSingle()
        BarsInTrade = oReader.ReadInt32()
        CurrentPL = oReader.ReadDouble()
        RealizedPL = oReader.ReadDouble()
        CurrentCommission = oReader.ReadDouble()
        ' The old fills are dropped before reading, so the result holds only the stream's
        ' transactions.
        matTransactions.Clear()
        ' The loop bound is read once, before the first pass, and a count of 0 gives no passes.
        For j As Integer = 1 To oReader.ReadInt32()
            ' Visual Basic evaluates arguments from left to right, so the reads happen in the
            ' order ToBinary wrote them: order number, date, action, type, quantity, price,
            ' commission, amount.
            matTransactions.Add(MakeTransaction(oReader.ReadString(), Date.FromBinary(oReader.ReadInt64()), CType(oReader.ReadInt32(), IOrder.enuOrderAction), CType(oReader.ReadInt32(), IOrder.enuOrderType), oReader.ReadSingle(), oReader.ReadDouble(), oReader.ReadDouble(), oReader.ReadDouble()))
        Next j
    End Sub

End Class
