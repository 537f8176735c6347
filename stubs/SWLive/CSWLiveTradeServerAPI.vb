' A stand-in for the SWLive trade server and its client API (CSWLiveTradeServerAPI), which cannot be
' had here: an in-process server that keeps the trades the trade plans share (TransmitTrade), by
' trade ID, until they are recalled. There is no network, so it is always reachable.
Option Strict On
Option Explicit On

Imports VTBase70

Public Class CSWLiveTradeServerAPI

    ''' <summary>
    ''' A trade as the trade plans send it: its account, symbol, plan state, orders and position.
    ''' TradeID is -1 for a new trade and holds the ID the server gave it once sent.
    ''' </summary>
    Public Class CTransmitArgs
        Public Property TradeID() As Long
        Public Property Add() As Boolean
        Public Property Broker() As String
        Public Property AccountName() As String
        Public Property AccountEquity() As Double
        Public Property Symbol() As String
        Public Property Country() As String
        Public Property Exchange() As String
        Public Property SymbolType() As enuSymbolType
        Public Property Periodicity() As enuPeriodicity
        Public Property Compression() As Short
        Public Property TradePlanState() As ITradePlan.TypeTradePlanState
        Public Property TickSize() As Double
        Public Property LastPrice() As Double
        Public Property AllOrders() As List(Of IOrder)
        Public Property EventOrder() As IOrder
        Public Property Position() As IPosition
    End Class

    Private ReadOnly moLock As New Object
    ''' <summary>
    ''' The trades on the server by ID.
    ''' </summary>
    Private ReadOnly mcolTrades As New Dictionary(Of Long, CTransmitArgs)
    ''' <summary>
    ''' What this client last sent of each trade.
    ''' </summary>
    Private ReadOnly mcolCache As New Dictionary(Of Long, CTransmitArgs)
    Private mnLastID As Long

    Public ReadOnly Property Connected() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A new trade (Add) gets the next ID in oArgs.TradeID; an update replaces the trade of its ID,
    ''' which must be on the server.
    ''' </summary>
    Public Function TransmitTrade(ByVal oArgs As CTransmitArgs) As Boolean
        SyncLock moLock
            If oArgs.Add Then
                mnLastID += 1
                oArgs.TradeID = mnLastID
            ElseIf Not mcolTrades.ContainsKey(oArgs.TradeID) Then
                Return False
            End If
            mcolTrades(oArgs.TradeID) = oArgs
            mcolCache(oArgs.TradeID) = oArgs
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Takes the trade off the server.
    ''' </summary>
    Public Sub RecallTradePlan(ByVal lTradeID As Long)
        SyncLock moLock
            mcolTrades.Remove(lTradeID)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Forgets what this client last sent of the trade.
    ''' </summary>
    Public Sub CleanTradeCache(ByVal lTradeID As Long)
        SyncLock moLock
            mcolCache.Remove(lTradeID)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The trades on the server, one entry of each array a trade; their number.
    ''' </summary>
    Public Function GetTrades(ByRef alTradeIDs() As Long, ByRef asBrokers() As String, ByRef asAccountNames() As String, ByRef asSymbols() As String,
                              ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
        Dim aoTrades() As CTransmitArgs

        SyncLock moLock
            aoTrades = mcolTrades.Values.ToArray
        End SyncLock
        alTradeIDs = aoTrades.Select(Function(o) o.TradeID).ToArray
        asBrokers = aoTrades.Select(Function(o) o.Broker).ToArray
        asAccountNames = aoTrades.Select(Function(o) o.AccountName).ToArray
        asSymbols = aoTrades.Select(Function(o) o.Symbol).ToArray
        asCountries = aoTrades.Select(Function(o) o.Country).ToArray
        asExchanges = aoTrades.Select(Function(o) o.Exchange).ToArray
        anSymbolTypes = aoTrades.Select(Function(o) o.SymbolType).ToArray
        Return aoTrades.Length
    End Function

End Class
