' A stand-in for SWLiveBase, the client library of the SWLive Elite Broker and trade servers, which
' cannot be had here: the callback interfaces a client implements and the account, order, position
' and symbol records the servers hand over, with only the members the program uses. The records
' carry the program's own enums (VTBase70), as the clients copy them one to one.
Option Strict On
Option Explicit On

Imports VTBase70

Namespace SWLiveBase

    ''' <summary>
    ''' What every SWLive server tells its client.
    ''' </summary>
    Public Interface ISWLiveAPIClient
        Sub Disconnected(ByVal sReason As String)
        Sub Status(ByVal sStatus As String)
        ''' <summary>
        ''' The reason behind a call that returned False, told before the call returns.
        ''' </summary>
        Sub [Error](ByVal sError As String)
        Sub Heartbeat(ByVal dServerTime As Date)
    End Interface

    ''' <summary>
    ''' What the Elite Broker server tells its client. The Get*Progress calls answer the API's Get*
    ''' calls, in batches, the last with bComplete set; the *Updated/*Removed calls come through
    ''' OperationInvoke, on the client's thread.
    ''' </summary>
    Public Interface ISWLiveEliteBrokerAPIClient
        Inherits ISWLiveAPIClient

        Sub OperationInvoke(ByVal oDelegate As System.Delegate, ByVal ParamArray aoArgs() As Object)
        Sub Connected()
        Sub AccountUpdated(ByVal oEliteAccount As ISWLiveEliteAccount)
        Sub AccountRemoved(ByVal oEliteAccount As ISWLiveEliteAccount)
        Sub PositionUpdated(ByVal oElitePosition As ISWLiveElitePosition)
        Sub PositionRemoved(ByVal oElitePosition As ISWLiveElitePosition)
        Sub OrderUpdated(ByVal oEliteOrder As ISWLiveEliteOrder)
        Sub GetAccountsProgress(ByVal nProgress As Integer, ByVal aoAccounts() As ISWLiveEliteAccount, ByVal bComplete As Boolean)
        Sub GetOpenOrdersProgress(ByVal nProgress As Integer, ByVal aoOrders() As ISWLiveEliteOrder, ByVal bComplete As Boolean)
        Sub GetHistoricalOrdersProgress(ByVal nProgress As Integer, ByVal aoOrders() As ISWLiveEliteOrder, ByVal bComplete As Boolean)
        Sub GetOpenPositionsProgress(ByVal nProgress As Integer, ByVal aoPositions() As ISWLiveElitePosition, ByVal bComplete As Boolean)
        Sub GetHistoricalPositionsProgress(ByVal nProgress As Integer, ByVal aoPositions() As ISWLiveElitePosition, ByVal bComplete As Boolean)
    End Interface

    ''' <summary>
    ''' A symbol as the server knows it.
    ''' </summary>
    Public Class CSWLiveSymbol
        Public Property Symbol() As String
        Public Property Country() As String
        Public Property SymbolType() As enuSymbolType
        Public Property Margin() As Double
        Public Property PriceFactor() As Double = 1

        ''' <summary>
        ''' A continuous (rolled) futures contract, named with a leading '@' or a trailing '#'
        ''' ("@ES", "ES#"); the server trades only real contracts.
        ''' </summary>
        Public Shared Function IsContinuousContract(ByVal sSymbol As String) As Boolean
            If String.IsNullOrEmpty(sSymbol) Then Return False
            Return sSymbol.StartsWith("@") OrElse sSymbol.EndsWith("#")
        End Function
    End Class

    Public Interface ISWLiveEliteAccount
        Property ID() As Long
        Property AccountName() As String
        Property Margin() As Double
        Property CurrentCash() As Double
        Property CurrentEquity() As Double
        Property CurrentBP() As Double
        Property LongPositionsValue() As Double
        Property ShortPositionsValue() As Double
    End Interface

    Public Class CSWLiveEliteAccount
        Implements ISWLiveEliteAccount

        Public Property ID() As Long Implements ISWLiveEliteAccount.ID
        Public Property AccountName() As String Implements ISWLiveEliteAccount.AccountName
        Public Property Margin() As Double Implements ISWLiveEliteAccount.Margin
        Public Property CurrentCash() As Double Implements ISWLiveEliteAccount.CurrentCash
        Public Property CurrentEquity() As Double Implements ISWLiveEliteAccount.CurrentEquity
        Public Property CurrentBP() As Double Implements ISWLiveEliteAccount.CurrentBP
        Public Property LongPositionsValue() As Double Implements ISWLiveEliteAccount.LongPositionsValue
        Public Property ShortPositionsValue() As Double Implements ISWLiveEliteAccount.ShortPositionsValue

        Public Function Clone() As CSWLiveEliteAccount
            Return CType(MemberwiseClone(), CSWLiveEliteAccount)
        End Function
    End Class

    ''' <summary>
    ''' An order; a fill of a position is an order record too (its execution date, price and total).
    ''' </summary>
    Public Interface ISWLiveEliteOrder
        Property ID() As Long
        Property OrderToken() As String
        Property AccountID() As Long
        Property AccountName() As String
        Property SymbolObject() As CSWLiveSymbol
        Property Periodicity() As enuPeriodicity
        Property Compression() As Short
        Property OrderAction() As IOrder.enuOrderAction
        Property OrderType() As IOrder.enuOrderType
        Property OrderTIF() As IOrder.enuTimeInForce
        Property OrderEvent() As IOrder.enuOrderEvent
        Property OrderQuantity() As Single
        Property OrderStopPrice() As Double
        Property OrderLimitPrice() As Double
        Property OrderTrailOffset() As Double
        Property OrderTriggerTime() As Date
        Property OrderDate() As Date
        Property OrderExecutionDate() As Date
        Property OrderExecutionPrice() As Double
        Property OrderCommission() As Double
        ''' <summary>
        ''' What the fill took from the account's cash (negative for a sale).
        ''' </summary>
        Property OrderTotal() As Double
        Property OrderMessage() As String
    End Interface

    Public Class CSWLiveEliteOrder
        Implements ISWLiveEliteOrder

        Public Property ID() As Long Implements ISWLiveEliteOrder.ID
        Public Property OrderToken() As String Implements ISWLiveEliteOrder.OrderToken
        Public Property AccountID() As Long Implements ISWLiveEliteOrder.AccountID
        Public Property AccountName() As String Implements ISWLiveEliteOrder.AccountName
        Public Property SymbolObject() As CSWLiveSymbol Implements ISWLiveEliteOrder.SymbolObject
        Public Property Periodicity() As enuPeriodicity Implements ISWLiveEliteOrder.Periodicity
        Public Property Compression() As Short Implements ISWLiveEliteOrder.Compression
        Public Property OrderAction() As IOrder.enuOrderAction Implements ISWLiveEliteOrder.OrderAction
        Public Property OrderType() As IOrder.enuOrderType Implements ISWLiveEliteOrder.OrderType
        Public Property OrderTIF() As IOrder.enuTimeInForce Implements ISWLiveEliteOrder.OrderTIF
        Public Property OrderEvent() As IOrder.enuOrderEvent Implements ISWLiveEliteOrder.OrderEvent
        Public Property OrderQuantity() As Single Implements ISWLiveEliteOrder.OrderQuantity
        Public Property OrderStopPrice() As Double Implements ISWLiveEliteOrder.OrderStopPrice
        Public Property OrderLimitPrice() As Double Implements ISWLiveEliteOrder.OrderLimitPrice
        Public Property OrderTrailOffset() As Double Implements ISWLiveEliteOrder.OrderTrailOffset
        Public Property OrderTriggerTime() As Date Implements ISWLiveEliteOrder.OrderTriggerTime
        Public Property OrderDate() As Date Implements ISWLiveEliteOrder.OrderDate
        Public Property OrderExecutionDate() As Date Implements ISWLiveEliteOrder.OrderExecutionDate
        Public Property OrderExecutionPrice() As Double Implements ISWLiveEliteOrder.OrderExecutionPrice
        Public Property OrderCommission() As Double Implements ISWLiveEliteOrder.OrderCommission
        Public Property OrderTotal() As Double Implements ISWLiveEliteOrder.OrderTotal
        Public Property OrderMessage() As String Implements ISWLiveEliteOrder.OrderMessage

        Public Function Clone() As CSWLiveEliteOrder
            Return CType(MemberwiseClone(), CSWLiveEliteOrder)
        End Function
    End Class

    ''' <summary>
    ''' An account's holding of one symbol: CloseableQuantity is signed (negative when short).
    ''' </summary>
    Public Interface ISWLiveElitePosition
        Property AccountName() As String
        Property SymbolObject() As CSWLiveSymbol
        Property Periodicity() As enuPeriodicity
        Property Compression() As Short
        Property CloseableQuantity() As Single
        Property PendingBuyQuantity() As Single
        Property PendingSellQuantity() As Single
        Property EntryDate() As Date
        Property EntryPrice() As Double
        Property ExitDate() As Date
        Property ExitPrice() As Double
        Property LastPrice() As Double
        Property CurrentPL() As Double
        Property RealizedPL() As Double
        ReadOnly Property Transactions() As List(Of ISWLiveEliteOrder)
    End Interface

    Public Class CSWLiveElitePosition
        Implements ISWLiveElitePosition

        Private mcolTransactions As New List(Of ISWLiveEliteOrder)

        Public Property AccountName() As String Implements ISWLiveElitePosition.AccountName
        Public Property SymbolObject() As CSWLiveSymbol Implements ISWLiveElitePosition.SymbolObject
        Public Property Periodicity() As enuPeriodicity Implements ISWLiveElitePosition.Periodicity
        Public Property Compression() As Short Implements ISWLiveElitePosition.Compression
        Public Property CloseableQuantity() As Single Implements ISWLiveElitePosition.CloseableQuantity
        Public Property PendingBuyQuantity() As Single Implements ISWLiveElitePosition.PendingBuyQuantity
        Public Property PendingSellQuantity() As Single Implements ISWLiveElitePosition.PendingSellQuantity
        Public Property EntryDate() As Date Implements ISWLiveElitePosition.EntryDate
        Public Property EntryPrice() As Double Implements ISWLiveElitePosition.EntryPrice
        Public Property ExitDate() As Date Implements ISWLiveElitePosition.ExitDate
        Public Property ExitPrice() As Double Implements ISWLiveElitePosition.ExitPrice
        Public Property LastPrice() As Double Implements ISWLiveElitePosition.LastPrice
        Public Property CurrentPL() As Double Implements ISWLiveElitePosition.CurrentPL
        Public Property RealizedPL() As Double Implements ISWLiveElitePosition.RealizedPL

        Public ReadOnly Property Transactions() As List(Of ISWLiveEliteOrder) Implements ISWLiveElitePosition.Transactions
            Get
                Return mcolTransactions
            End Get
        End Property

        ''' <summary>
        ''' A copy to hand to the client: the server goes on changing its own.
        ''' </summary>
        Public Function Clone() As CSWLiveElitePosition
            Dim oCopy As CSWLiveElitePosition = CType(MemberwiseClone(), CSWLiveElitePosition)
            oCopy.mcolTransactions = New List(Of ISWLiveEliteOrder)(mcolTransactions)
            Return oCopy
        End Function
    End Class

    Public NotInheritable Class CBrokerUtility

        ''' <summary>
        ''' The quantity as it changes a position: positive for a buy or a cover, negative for a
        ''' sale or a short sale.
        ''' </summary>
        Public Shared Function ToPositionQuantity(ByVal fQuantity As Single, ByVal nOrderAction As IOrder.enuOrderAction) As Single
            Select Case nOrderAction
                Case IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuSellShort
                    Return -Math.Abs(fQuantity)
                Case Else
                    Return Math.Abs(fQuantity)
            End Select
        End Function

    End Class

End Namespace
