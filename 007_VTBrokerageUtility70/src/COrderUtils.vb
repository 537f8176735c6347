Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Order helpers shared by the brokerage parts: the texts of the order enumerations, the kinds of
''' order types, price rounding and offsets, and the base order support of a paper account.
''' </summary>
Public NotInheritable Class COrderUtils

    ''' <summary>
    ''' The route an order takes when the broker names none.
    ''' </summary>
    Public Shared ReadOnly Property DefaultRoute() As String
        Get
            Return "Default"
        End Get
    End Property

    ''' <summary>
    ''' The part of the position a new trade-plan order trades, in percent.
    ''' </summary>
    Public Shared ReadOnly Property DefaultQuantity() As Single
        Get
            Return 100
        End Get
    End Property

    ''' <summary>
    ''' The number of bars of the average true range behind an ATR offset.
    ''' </summary>
    Public Shared ReadOnly Property DefaultATRPeriods() As Integer
        Get
            Return 14
        End Get
    End Property

    ''' <summary>
    ''' The price rounded to the nearest whole tick; a tick of 0 or less leaves it as it is.
    ''' </summary>
    Public Shared Function RoundPrice(ByVal dPrice As Double, ByVal dTickSize As Double) As Double
        If dTickSize <= 0 Then
            Return dPrice
        End If
        Return Math.Round(Math.Round(dPrice / dTickSize) * dTickSize, 10)
    End Function

    Public Shared Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
        Return EnumText(nOrderType, "enu")
    End Function

    Public Shared Function OrderActionToString(ByVal nOrderAction As IOrder.enuOrderAction) As String
        Return EnumText(nOrderAction, "enu")
    End Function

    Public Shared Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String
        Return EnumText(nOrderTIF, "enu")
    End Function

    Public Shared Function OrderEventToString(ByVal nOrderEvent As IOrder.enuOrderEvent) As String
        Return EnumText(nOrderEvent, "enuOrder")
    End Function

    Public Shared Function OrderClassToString(ByVal nOrderClass As IOrder.enuOrderClass) As String
        Return EnumText(nOrderClass, "enu")
    End Function

    Public Shared Function OffsetUnitToString(ByVal nOffsetUnit As IOrder.enuOffsetUnit) As String
        Return EnumText(nOffsetUnit, "enuOffsetUnit")
    End Function

    ''' <summary>
    ''' The member's name without its prefix ("enuSellShort" gives "SellShort"), or the number of
    ''' a value the enumeration does not define.
    ''' </summary>
    Private Shared Function EnumText(ByVal nValue As [Enum], ByVal sPrefix As String) As String
        Dim sName As String = nValue.ToString()
        If sName.StartsWith(sPrefix) AndAlso sName.Length > sPrefix.Length Then
            sName = sName.Substring(sPrefix.Length)
        End If
        Return sName
    End Function

    ''' <summary>
    ''' True for the order types that carry a stop price.
    ''' </summary>
    Public Shared Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Select Case nOrderType
            Case IOrder.enuOrderType.enuStopLimit, IOrder.enuOrderType.enuStopMarket, IOrder.enuOrderType.enuStopTTO,
                 IOrder.enuOrderType.enuStopLimitTTO, IOrder.enuOrderType.enuStopTrail, IOrder.enuOrderType.enuTrailingStop,
                 IOrder.enuOrderType.enuLimitStop
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' True for the order types that carry a limit price.
    ''' </summary>
    Public Shared Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Select Case nOrderType
            Case IOrder.enuOrderType.enuLimit, IOrder.enuOrderType.enuLimitClose, IOrder.enuOrderType.enuLimitOpen,
                 IOrder.enuOrderType.enuLimitTrail, IOrder.enuOrderType.enuLimitTTO, IOrder.enuOrderType.enuCondOrdLimit,
                 IOrder.enuOrderType.enuStopLimit, IOrder.enuOrderType.enuStopLimitTTO, IOrder.enuOrderType.enuLimitStop
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' True for the order types filled at the market without a price.
    ''' </summary>
    Public Shared Function IsMarketOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Select Case nOrderType
            Case IOrder.enuOrderType.enuMarket, IOrder.enuOrderType.enuMarketClose, IOrder.enuOrderType.enuMarketOpen,
                 IOrder.enuOrderType.enuMarketTrail, IOrder.enuOrderType.enuMarketTTO, IOrder.enuOrderType.enuCondOrdMarket,
                 IOrder.enuOrderType.enuBarOpen
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' True for the order types whose price trails the market.
    ''' </summary>
    Public Shared Function IsTrailingOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Select Case nOrderType
            Case IOrder.enuOrderType.enuLimitTrail, IOrder.enuOrderType.enuMarketTrail, IOrder.enuOrderType.enuStopTrail,
                 IOrder.enuOrderType.enuTrailingStop
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' True for the order types with a price that can be moved while the order is open.
    ''' </summary>
    Public Shared Function IsAdjustable(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return IsStopOrder(nOrderType) OrElse IsLimitOrder(nOrderType)
    End Function

    ''' <summary>
    ''' True for a trade-plan order priced at the virtual stop's level (a stop or limit offset
    ''' in the virtual-level unit), which moves with that stop.
    ''' </summary>
    Public Shared Function IsVirtualDependent(ByVal oOrder As ITradePlanOrder) As Boolean
        Return oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel OrElse
               oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel
    End Function

    ''' <summary>
    ''' True when one of the condition's orders depends on the virtual stop.
    ''' </summary>
    Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition) As Boolean
        For Each oOrder As ITradePlanOrder In oCondition.Orders()
            If IsVirtualDependent(oOrder) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when one of the condition's orders on leg nLegID depends on the virtual stop and
    ''' buys (buy or cover) when bIsBuy, or sells (sell or sell short) when not.
    ''' </summary>
    Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition, ByVal nLegID As Integer, ByVal bIsBuy As Boolean) As Boolean
        For Each oOrder As ITradePlanOrder In oCondition.LegOrders(nLegID)
            Dim bBuys As Boolean = oOrder.OrderAction = IOrder.enuOrderAction.enuBuy OrElse oOrder.OrderAction = IOrder.enuOrderAction.enuCover
            If bBuys = bIsBuy AndAlso IsVirtualDependent(oOrder) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The order support of a paper account: market, limit, stop and stop-limit orders, every
    ''' action, the default route, day and good-till-cancelled, for stocks (optionable or not),
    ''' futures, options and forex.
    ''' </summary>
    Public Shared Function GetBaseOrderSupport() As IOrderSupport
        Dim sNativeInfo As String = String.Empty
        Dim oSupport As IOrderSupport = New COrderSupport

        Try
            oSupport.DefaultRoute = DefaultRoute
            Dim anActions() As IOrder.enuOrderAction = {IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuSellShort, IOrder.enuOrderAction.enuCover}
            Dim anTIFs() As IOrder.enuTimeInForce = {IOrder.enuTimeInForce.enuDay, IOrder.enuTimeInForce.enuGTC}
            For Each nSymbolType As enuSymbolType In New enuSymbolType() {enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeOptionableEquity, enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeOption, enuSymbolType.enuSymbolTypeForex}
                For Each nOrderType As IOrder.enuOrderType In New IOrder.enuOrderType() {IOrder.enuOrderType.enuMarket, IOrder.enuOrderType.enuLimit, IOrder.enuOrderType.enuStopMarket, IOrder.enuOrderType.enuStopLimit}
                    oSupport.AddOrderTypeSupport(nSymbolType, nOrderType, anActions, New String() {DefaultRoute}, anTIFs, False)
                Next
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return oSupport
    End Function

    ''' <summary>
    ''' The last bar at or before dDate, or -1 when dDate is before the first bar.
    ''' </summary>
    Public Shared Function FindRecordByDate(ByVal oDP As CNSDPBase, ByVal dDate As Date) As Integer
        Dim adDates() As Date = oDP.ArrDate()
        Dim nRec As Integer = Array.BinarySearch(adDates, 0, oDP.NumRec, dDate)

        If nRec < 0 Then
            nRec = (Not nRec) - 1
        End If
        Return nRec
    End Function

    ''' <summary>
    ''' The price at an offset from bar nRec: the base price the direction names (the bar's or the
    ''' prior bar's close, high, low or open, or dEntryValue for the prior fill) moved up or down by
    ''' dOffset points, percent of the base, or average true ranges of nATRPeriods bars. A virtual
    ''' level is the price dOffset itself. With bRound the price is rounded to the series' tick.
    ''' </summary>
    Public Shared Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nATRPeriods As Integer, ByVal dOffset As Double,
                                              ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit,
                                              ByVal dEntryValue As Double, ByVal bRound As Boolean) As Double
        Dim sNativeInfo As String = String.Empty
        Dim dBase, dAmount, dPrice As Double
        Dim nPrior As Integer = Math.Max(nRec - 1, 0)

        Try
            Select Case nDirection
                Case IOrder.enuOffsetDirection.enuAboveClose, IOrder.enuOffsetDirection.enuBelowClose : dBase = oDP.Close(nRec)
                Case IOrder.enuOffsetDirection.enuAboveHigh : dBase = oDP.High(nRec)
                Case IOrder.enuOffsetDirection.enuBelowLow : dBase = oDP.Low(nRec)
                Case IOrder.enuOffsetDirection.enuAboveOpen, IOrder.enuOffsetDirection.enuBelowOpen : dBase = oDP.Open(nRec)
                Case IOrder.enuOffsetDirection.enuAboveClosePrior, IOrder.enuOffsetDirection.enuBelowClosePrior : dBase = oDP.Close(nPrior)
                Case IOrder.enuOffsetDirection.enuAboveHighPrior : dBase = oDP.High(nPrior)
                Case IOrder.enuOffsetDirection.enuBelowLowPrior : dBase = oDP.Low(nPrior)
                Case Else : dBase = dEntryValue
            End Select

            Select Case nUnit
                Case IOrder.enuOffsetUnit.enuOffsetUnitPoints : dAmount = dOffset
                Case IOrder.enuOffsetUnit.enuOffsetUnitPercent : dAmount = dBase * dOffset / 100
                Case IOrder.enuOffsetUnit.enuOffsetUnitATR : dAmount = dOffset * AverageTrueRange(oDP, nRec, nATRPeriods)
                Case Else : dAmount = 0
            End Select

            Select Case nDirection
                Case IOrder.enuOffsetDirection.enuBelowClose, IOrder.enuOffsetDirection.enuBelowLow, IOrder.enuOffsetDirection.enuBelowPriorFill,
                     IOrder.enuOffsetDirection.enuBelowClosePrior, IOrder.enuOffsetDirection.enuBelowLowPrior, IOrder.enuOffsetDirection.enuBelowOpen
                    dPrice = dBase - dAmount
                Case Else
                    dPrice = dBase + dAmount
            End Select
            If nUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then
                dPrice = dOffset
            End If

            If bRound Then
                dPrice = RoundPrice(dPrice, oDP.TickSize)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return dPrice
    End Function

    ''' <summary>
    ''' The prices of the broker order for a trade-plan order at bar nRec: a stop or limit level in
    ''' the unit None is the price itself, one in another unit an offset (GetPriceFromOffset) with
    ''' dRecentOrderLevel as the prior fill; a trailing order trails by the distance of its stop
    ''' from dCurrentClose, which is also the order's last price.
    ''' </summary>
    Public Shared Sub GetOrderLevels(ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal dRecentOrderLevel As Double,
                                     ByVal dCurrentClose As Double, ByRef tOrder As IBrokerClient.TypePlaceOrderDetails)
        tOrder.dLastPrice = dCurrentClose
        If IsStopOrder(oTPOrder.OrderType) Then
            tOrder.dStopPrice = OrderLevel(oTPOrder, oDP, nRec, oTPOrder.StopOffset, oTPOrder.StopOffsetDirection, oTPOrder.StopOffsetUnit, dRecentOrderLevel)
            If IsTrailingOrder(oTPOrder.OrderType) Then tOrder.dTrailOffset = Math.Abs(dCurrentClose - tOrder.dStopPrice)
        End If
        If IsLimitOrder(oTPOrder.OrderType) Then
            tOrder.dLimitPrice = OrderLevel(oTPOrder, oDP, nRec, oTPOrder.LimitOffset, oTPOrder.LimitOffsetDirection, oTPOrder.LimitOffsetUnit, dRecentOrderLevel)
        End If
    End Sub

    Private Shared Function OrderLevel(ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal dOffset As Double,
                                       ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal dRecentOrderLevel As Double) As Double
        If nUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone Then Return RoundPrice(dOffset, oDP.TickSize)
        Return GetPriceFromOffset(oDP, nRec, If(oTPOrder.ATRPeriods > 0, oTPOrder.ATRPeriods, DefaultATRPeriods), dOffset, nDirection, nUnit, dRecentOrderLevel, True)
    End Function

    ''' <summary>
    ''' True when the working order's prices (as UpdateSubmittedPrice records them: a stop-limit's
    ''' stop in SubmittedStopPrice) differ from tOrder's by half a tick or more, so the order has to
    ''' be replaced. An order with neither price is never replaced.
    ''' </summary>
    Public Shared Function ReplaceOrder(ByVal oTPOrder As ITradePlanOrder, ByVal tOrder As IBrokerClient.TypePlaceOrderDetails, ByVal dTickSize As Double, ByVal dCurrentClose As Double) As Boolean
        Dim bStop As Boolean = IsStopOrder(oTPOrder.OrderType)
        Dim bLimit As Boolean = IsLimitOrder(oTPOrder.OrderType)
        Dim dSubmittedStop As Double = If(bStop AndAlso bLimit, oTPOrder.SubmittedStopPrice, oTPOrder.SubmittedPrice)
        Dim dTolerance As Double = If(dTickSize > 0, dTickSize / 2, 0.0000001)

        Return (bStop AndAlso Math.Abs(tOrder.dStopPrice - dSubmittedStop) >= dTolerance) OrElse
               (bLimit AndAlso Math.Abs(tOrder.dLimitPrice - oTPOrder.SubmittedPrice) >= dTolerance)
    End Function

    ''' <summary>
    ''' The mean true range of the nPeriods bars up to nRec (fewer at the start of the series).
    ''' </summary>
    Private Shared Function AverageTrueRange(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nPeriods As Integer) As Double
        Dim dSum As Double
        Dim nCount As Integer

        For nBar As Integer = Math.Max(nRec - Math.Max(nPeriods, 1) + 1, 0) To nRec
            Dim dHigh As Double = oDP.High(nBar), dLow As Double = oDP.Low(nBar)
            If nBar > 0 Then
                dHigh = Math.Max(dHigh, oDP.Close(nBar - 1))
                dLow = Math.Min(dLow, oDP.Close(nBar - 1))
            End If
            dSum += dHigh - dLow
            nCount += 1
        Next
        Return If(nCount > 0, dSum / nCount, 0)
    End Function

End Class
