Option Strict Off
Option Explicit On

Imports System.IO
Imports VTBase70

''' <summary>
''' An account's positions on one underlyer (the underlyer itself and what is traded on it), each
''' position kept once by symbol and symbol type.
''' </summary>
Public Class CPositionManager
    Implements IPositionManager

    ''' <summary>
    ''' The one store of positions; AddPosition keeps one entry for each symbol (case ignored) and
    ''' symbol type, so a lookup never finds two.
    ''' </summary>
    Private ReadOnly mcolPositions As New Generic.List(Of IPosition)

    ''' <summary>
    ''' A fresh GUID for each new manager; CopyProperties and FromBinary overwrite it, so a clone or
    ''' a manager read back carries the source's ID.
    ''' </summary>
    Public Property ID() As String = Guid.NewGuid.ToString Implements IPositionManager.ID
    Public Property AccountName() As String Implements IPositionManager.AccountName
    Public Property Symbol() As String Implements IPositionManager.Symbol
    Public Property Country() As String Implements IPositionManager.Country
    Public Property Exchange() As String Implements IPositionManager.Exchange
    Public Property SymbolType() As enuSymbolType Implements IPositionManager.SymbolType

    Private Function IndexOf(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Integer
        ' Gives -1 when nothing matches; "msft" and "MSFT" of the same symbol type count as the
        ' same position, but the same symbol of another type does not.
        Return mcolPositions.FindIndex(Function(o) String.Equals(o.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso o.SymbolType = nSymbolType)
    End Function

    Public Sub ClearPositions() Implements IPositionManager.ClearPositions
        mcolPositions.Clear()
    End Sub

    Public Sub RemovePosition(ByVal oPosition As IPosition) Implements IPositionManager.RemovePosition
        ' Matches by symbol and type, not by reference, so any stored position with that key is
        ' removed, even a different object; a Nothing argument throws when its Symbol is read.
        Dim nIndex As Integer = IndexOf(oPosition.Symbol, oPosition.SymbolType)
        If nIndex >= 0 Then mcolPositions.RemoveAt(nIndex)
    End Sub

    Public Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IPositionManager.ContainsPosition
        Return IndexOf(sSymbol, nSymbolType) >= 0
    End Function

    Public Function PositionsByType(ByVal nSymbolType As enuSymbolType) As Generic.List(Of IPosition) Implements IPositionManager.PositionsByType
        ' FindAll returns a new list, so adding to or removing from the result leaves the
        ' manager's own list unchanged.
        Return mcolPositions.FindAll(Function(o) o.SymbolType = nSymbolType)
    End Function

    ''' <summary>
    ''' A position of a symbol there is already takes that one's place.
    ''' </summary>
    Public Sub AddPosition(ByVal oPosition As IPosition) Implements IPositionManager.AddPosition
        Dim nIndex As Integer = IndexOf(oPosition.Symbol, oPosition.SymbolType)
        ' ManagerID is stamped before the store, whether the position is new or replaces one.
        oPosition.ManagerID = ID
        ' A replacement takes the old entry's index, so the list order stays as positions were
        ' first added.
        If nIndex >= 0 Then mcolPositions(nIndex) = oPosition Else mcolPositions.Add(oPosition)
    End Sub

    ''' <summary>
    ''' The positions with a quantity held.
    ''' </summary>
    Public Function NumActive() As Integer Implements IPositionManager.NumActive
        ' Short positions have a negative quantity, so they count here as well as long ones.
        Return mcolPositions.FindAll(Function(o) o.CloseableQuantity <> 0).Count
    End Function

    ''' <summary>
    ''' The positions with orders still to fill.
    ''' </summary>
    Public Function NumPending() As Integer Implements IPositionManager.NumPending
        Return mcolPositions.FindAll(Function(o) o.PendingBuyQuantity <> 0 OrElse o.PendingSellQuantity <> 0).Count
    End Function

    ''' <summary>
    ''' The value of the positions held (negative for a short one) at the last close of their daily
    ''' bars, else at their last price.
    ''' </summary>
    Public Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double Implements IPositionManager.AllPositionsValue
        ' Values are signed, so shorts lower the total: 100 long at 10 and 50 short at 10 give
        ' 1000 - 500 = 500.
        Return mcolPositions.Sum(Function(o) PositionValue(o, oDataManager))
    End Function

    Public Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double Implements IPositionManager.LongPositionsValue
        Return mcolPositions.Where(Function(o) o.CloseableQuantity > 0).Sum(Function(o) PositionValue(o, oDataManager))
    End Function

    ''' <summary>
    ''' The value of the short positions, as a positive amount.
    ''' </summary>
    Public Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double Implements IPositionManager.ShortPositionsValue
        ' With 100 short at 5 and a factor of 1, PositionValue gives -500, and the negation
        ' returns 500.
        Return -mcolPositions.Where(Function(o) o.CloseableQuantity < 0).Sum(Function(o) PositionValue(o, oDataManager))
    End Function

    Private Shared Function PositionValue(ByVal oPosition As IPosition, ByVal oDataManager As IDataManager) As Double
        ' LastPrice stays the price when there is no data manager or the daily series has no bars.
        Dim dPrice As Double = oPosition.LastPrice
        Dim oDP As CNSDPBase = Nothing

        If Not oDataManager Is Nothing Then oDP = oDataManager.GetDP(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType, enuPeriodicity.enuPeriodDaily, 1)
        ' The close of the last bar, index NumRec - 1, is the latest daily close.
        If Not oDP Is Nothing AndAlso oDP.NumRec > 0 Then dPrice = oDP.Close(oDP.NumRec - 1)
        ' A PriceFactor of 0 counts as 1, so the value is never zeroed by an unset factor: 2 at
        ' 1.5 with factor 100 gives 300, with factor 0 gives 3.
        Return oPosition.CloseableQuantity * dPrice * If(oPosition.PriceFactor = 0, 1, oPosition.PriceFactor)
    End Function

    Public Function GetSymbols(ByRef asSymbols As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer Implements IPositionManager.GetSymbols
        ' Both arrays follow the list order, so entry i of each belongs to the same position.
        asSymbols = mcolPositions.Select(Function(o) o.Symbol).ToArray
        anSymbolTypes = mcolPositions.Select(Function(o) o.SymbolType).ToArray
        Return mcolPositions.Count
    End Function

    ''' <summary>
    ''' Nothing for a symbol there is no position in.
    ''' </summary>
    Default Public Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition Implements IPositionManager.Position
        Get
            Dim nIndex As Integer = IndexOf(sSymbol, nSymbolType)
            If nIndex >= 0 Then Return mcolPositions(nIndex)
            Return Nothing
        End Get
        Set(ByVal Value As IPosition)
            ' The index arguments are ignored on set; the value's own symbol and type decide which
            ' entry it replaces or whether it is appended.
            AddPosition(Value)
        End Set
    End Property

    Public ReadOnly Property Positions() As Generic.List(Of IPosition) Implements IPositionManager.Positions
        Get
            ' A new list over the same position objects: changing the list leaves the manager
            ' alone, but changing a position does not.
            Return New Generic.List(Of IPosition)(mcolPositions)
        End Get
    End Property

    Public ReadOnly Property NumPositions() As Integer Implements IPositionManager.NumPositions
        Get
            Return mcolPositions.Count
        End Get
    End Property

    Public ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer Implements IPositionManager.NumPositionsByType
        Get
            Return PositionsByType(nSymbolType).Count
        End Get
    End Property

    ''' <summary>
    ''' Managers order by account, then underlyer; 0 is the same.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oOther As IPositionManager = TryCast(oObject, IPositionManager)
        ' A Nothing argument or any object that is not a manager makes this manager compare as
        ' smaller.
        If oOther Is Nothing Then Return -1
        CompareTo = String.Compare(AccountName, oOther.AccountName, StringComparison.OrdinalIgnoreCase)
        ' Each later key is compared only while all earlier ones tie.
        If CompareTo = 0 Then CompareTo = String.Compare(Symbol, oOther.Symbol, StringComparison.OrdinalIgnoreCase)
        If CompareTo = 0 Then CompareTo = String.Compare(Country, oOther.Country, StringComparison.OrdinalIgnoreCase)
        If CompareTo = 0 Then CompareTo = String.Compare(Exchange, oOther.Exchange, StringComparison.OrdinalIgnoreCase)
        If CompareTo = 0 Then CompareTo = SymbolType.CompareTo(oOther.SymbolType)
    End Function

    ''' <summary>
    ''' A manager of the same ID over copies of the positions.
    ''' </summary>
    Public Function Clone() As IPositionManager Implements IPositionManager.Clone
        Dim oClone As New CPositionManager
        ' The clone takes this manager's ID and holds each position's own Clone, not the same
        ' objects.
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    Public Sub CopyProperties(ByVal oSource As IPositionManager) Implements IPositionManager.CopyProperties
        ID = oSource.ID
        AccountName = oSource.AccountName
        Symbol = oSource.Symbol
        Country = oSource.Country
        Exchange = oSource.Exchange
        SymbolType = oSource.SymbolType
        ' Clearing first makes the copy replace the positions rather than add to them.
        mcolPositions.Clear()
        mcolPositions.AddRange(oSource.Positions.Select(Function(o) o.Clone))
    End Sub

    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IPositionManager.ToBinary
        ' BinaryWriter throws on a Nothing string, so Nothing is written as an empty string and is
        ' read back as one.
        oWriter.Write(If(ID, String.Empty))
        oWriter.Write(If(AccountName, String.Empty))
        oWriter.Write(If(Symbol, String.Empty))
        oWriter.Write(If(Country, String.Empty))
        oWriter.Write(If(Exchange, String.Empty))
        oWriter.Write(CInt(SymbolType))
        ' The count goes before the positions so FromBinary knows how many to read.
        oWriter.Write(mcolPositions.Count)
        For Each oPosition As IPosition In mcolPositions
            oPosition.ToBinary(oWriter)
        Next oPosition
    End Sub

    Public Sub FromBinary(ByVal oReader As BinaryReader) Implements IPositionManager.FromBinary
        ' Fields must be read in exactly the order ToBinary writes them, or every later read is
        ' misaligned.
        ID = oReader.ReadString()
        AccountName = oReader.ReadString()
        Symbol = oReader.ReadString()
        Country = oReader.ReadString()
        Exchange = oReader.ReadString()
        SymbolType = CType(oReader.ReadInt32(), enuSymbolType)
        mcolPositions.Clear()
        ' The count is read once as the loop bound; a count of 0 leaves the list empty.
        For j As Integer = 1 To oReader.ReadInt32()
            Dim oPosition As New CPosition
            oPosition.FromBinary(oReader)
            mcolPositions.Add(oPosition)
        Next j
    End Sub

End Class
