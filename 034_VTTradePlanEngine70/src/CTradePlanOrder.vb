Imports System.IO
Imports VTBase70
Imports VTBrokerageUtility70

''' <summary>
''' One order of a trade plan condition: what to place (class, action, type, quantity, offsets of the
''' stop and limit prices, option contract choice) and what became of it (submitted, filled, prices,
''' dates). The leg ID ties the orders of one instrument across the plan's steps.
''' </summary>
Public Class CTradePlanOrder
    Implements ITradePlanOrder

    Private mnLegID As Integer
    ''' <summary>
    ''' Call and put classes switch on the option handling in ToBinary, FromBinary, OrderSummary and
    ''' GetOptionContract, so this value decides the saved layout as well as the text shown.
    ''' </summary>
    Private mnOrderClass As IOrder.enuOrderClass
    Private mbOrderSubmitted As Boolean
    Private mbOrderFilled As Boolean
    Private mbOrderError As Boolean
    Private msOrderNumber As String
    ''' <summary>
    ''' The order's token; the broker client fills it in when the order is placed.
    ''' </summary>
    Friend msOrderToken As String
    Private mnOrderEvent As IOrder.enuOrderEvent
    Private mnOrderAction As IOrder.enuOrderAction
    Private mnOrderType As IOrder.enuOrderType
    Private msOrderRoute As String
    Private mnOrderTIF As IOrder.enuTimeInForce
    ''' <summary>
    ''' When above zero this fixed quantity wins over mfQuantityPercent in OrderSummary;
    ''' ValidateOrder accepts the order if either of the two is above zero.
    ''' </summary>
    Private mfQuantity As Single
    ''' <summary>
    ''' A percent of the initial quantity. For example, 50 with an initial quantity of 200 shows as
    ''' 100 while in a trade.
    ''' </summary>
    Private mfQuantityPercent As Single
    Private mnOptionRoll As Integer
    Private mnOptionExpiration As Integer
    Private mbOptionITM As Boolean
    Private mnOptionOffset As IOptionable.enuMoneyOffset
    Private mfOptionOffsetAmount As Single
    ''' <summary>
    ''' Written only for a submitted call or put order; until then GetOptionContract picks a
    ''' contract from the chain on each call instead.
    ''' </summary>
    Private moOptionContract As IOption
    Private mnStopOffsetDirection As IOrder.enuOffsetDirection
    Private mnStopOffsetUnit As IOrder.enuOffsetUnit
    Private mnLimitOffsetDirection As IOrder.enuOffsetDirection
    Private mnLimitOffsetUnit As IOrder.enuOffsetUnit
    Private mdStopOffset As Double
    Private mdLimitOffset As Double
    Private mnATRPeriods As Integer
    Private mdDateSubmitted As Date
    Private mdDateExecuted As Date
    Private mdSubmittedPrice As Double
    Private mdSubmittedStopPrice As Double
    Private mdExecutedPrice As Double
    Private mnTimeLimit As Integer
    ''' <summary>
    ''' mbAdjusting, mdAdjustedOffset and mbStopTriggered are not written by ToBinary nor compared
    ''' by CompareTo, so they return to their defaults after a save and load but survive Clone.
    ''' </summary>
    Private mbAdjusting As Boolean
    Private mdAdjustedOffset As Double
    Private mbTriggerAtTime As Boolean
    Private mbAllorNone As Boolean
    Private mdTriggerTime As Date
    Private mbStopTriggered As Boolean

    ''' <summary>
    ''' The 2010 PR3L order layout: the option block only for call and put orders, its contract only
    ''' once the order was submitted. FromBinary reads the fields in this order.
    ''' </summary>
    Private Sub ITradePlanOrder_ToBinary(ByVal oWriter As BinaryWriter) Implements ITradePlanOrder.ToBinary

        ' The class goes first because FromBinary needs it to decide whether the option block
        ' follows; the submitted flag, written soon after, decides whether a contract follows that
        ' block.
        oWriter.Write(CShort(mnOrderClass))
        oWriter.Write(mnLegID)
        oWriter.Write(mbOrderSubmitted)
        oWriter.Write(mbOrderFilled)
        oWriter.Write(mbOrderError)
        ' BinaryWriter cannot write a null string, so a null route, token or number is written as
        ' an empty string and reads back as empty, not Nothing.
        oWriter.Write(If(msOrderRoute, String.Empty))
        oWriter.Write(If(msOrderToken, String.Empty))
        oWriter.Write(If(msOrderNumber, String.Empty))
        ' Enums are narrowed to 16-bit values with CShort and read back with ReadInt16; a value
        ' outside the Short range raises an overflow here.
        oWriter.Write(CShort(mnOrderEvent))
        oWriter.Write(CShort(mnOrderAction))
        oWriter.Write(CShort(mnOrderType))
        oWriter.Write(CShort(mnOrderTIF))
        oWriter.Write(mnATRPeriods)
        oWriter.Write(mnTimeLimit)
        ' Quantities are Single (4 bytes), offsets and prices Double (8 bytes); reader and writer
        ' must agree on each width or every later field is misread.
        oWriter.Write(mfQuantity)
        oWriter.Write(mfQuantityPercent)
        oWriter.Write(mdLimitOffset)
        oWriter.Write(mdStopOffset)
        ' Dates go out as OLE Automation doubles; an unset Date writes as 0 and reads back as the
        ' OLE base date rather than the default Date value.
        oWriter.Write(mdTriggerTime.ToOADate)
        oWriter.Write(mdSubmittedStopPrice)
        oWriter.Write(CShort(mnStopOffsetDirection))
        oWriter.Write(CShort(mnStopOffsetUnit))
        oWriter.Write(CShort(mnLimitOffsetDirection))
        oWriter.Write(CShort(mnLimitOffsetUnit))
        oWriter.Write(mbTriggerAtTime)
        oWriter.Write(mbAllorNone)
        oWriter.Write(mdDateSubmitted.ToOADate)
        oWriter.Write(mdDateExecuted.ToOADate)
        oWriter.Write(mdSubmittedPrice)
        oWriter.Write(mdExecutedPrice)

        ' Non-option orders write nothing here, so the record length depends on the class; the
        ' reader must apply the same IsOptionOrder test.
        If IsOptionOrder() Then
            oWriter.Write(mnOptionRoll)
            oWriter.Write(mnOptionExpiration)
            oWriter.Write(mbOptionITM)
            oWriter.Write(CShort(mnOptionOffset))
            oWriter.Write(mfOptionOffsetAmount)
            If mbOrderSubmitted Then
                ' FromBinary always reads a contract for a submitted option order, so a blank
                ' COption is created and written when none is held, keeping the stream aligned;
                ' the blank contract then stays on this order.
                If moOptionContract Is Nothing Then moOptionContract = New COption
                moOptionContract.ToBinary(oWriter)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the fields in exactly the order ToBinary writes them; a field added to one must go at
    ''' the same spot in the other, or every later value is misread.
    ''' </summary>
    Private Sub ITradePlanOrder_FromBinary(ByVal oReader As BinaryReader) Implements ITradePlanOrder.FromBinary

        ' The class must be read before the IsOptionOrder test below, which uses this field to
        ' decide whether the option block is present.
        mnOrderClass = CType(oReader.ReadInt16, IOrder.enuOrderClass)
        mnLegID = oReader.ReadInt32
        mbOrderSubmitted = oReader.ReadBoolean
        mbOrderFilled = oReader.ReadBoolean
        mbOrderError = oReader.ReadBoolean
        msOrderRoute = oReader.ReadString
        msOrderToken = oReader.ReadString
        msOrderNumber = oReader.ReadString
        mnOrderEvent = CType(oReader.ReadInt16, IOrder.enuOrderEvent)
        mnOrderAction = CType(oReader.ReadInt16, IOrder.enuOrderAction)
        mnOrderType = CType(oReader.ReadInt16, IOrder.enuOrderType)
        mnOrderTIF = CType(oReader.ReadInt16, IOrder.enuTimeInForce)
        mnATRPeriods = oReader.ReadInt32
        mnTimeLimit = oReader.ReadInt32
        mfQuantity = oReader.ReadSingle
        mfQuantityPercent = oReader.ReadSingle
        mdLimitOffset = oReader.ReadDouble
        mdStopOffset = oReader.ReadDouble
        mdTriggerTime = Date.FromOADate(oReader.ReadDouble)
        mdSubmittedStopPrice = oReader.ReadDouble
        mnStopOffsetDirection = CType(oReader.ReadInt16, IOrder.enuOffsetDirection)
        mnStopOffsetUnit = CType(oReader.ReadInt16, IOrder.enuOffsetUnit)
        mnLimitOffsetDirection = CType(oReader.ReadInt16, IOrder.enuOffsetDirection)
        mnLimitOffsetUnit = CType(oReader.ReadInt16, IOrder.enuOffsetUnit)
        mbTriggerAtTime = oReader.ReadBoolean
        mbAllorNone = oReader.ReadBoolean
        mdDateSubmitted = Date.FromOADate(oReader.ReadDouble)
        mdDateExecuted = Date.FromOADate(oReader.ReadDouble)
        mdSubmittedPrice = oReader.ReadDouble
        mdExecutedPrice = oReader.ReadDouble

        ' For a non-option order nothing is read here, so the option fields keep whatever values
        ' this instance already held.
        If IsOptionOrder() Then
            mnOptionRoll = oReader.ReadInt32
            mnOptionExpiration = oReader.ReadInt32
            mbOptionITM = oReader.ReadBoolean
            mnOptionOffset = CType(oReader.ReadInt16, IOptionable.enuMoneyOffset)
            mfOptionOffsetAmount = oReader.ReadSingle
            If mbOrderSubmitted Then
                ' A submitted option order always gets a new COption, replacing any contract held
                ' before the load.
                moOptionContract = New COption
                moOptionContract.FromBinary(oReader)
            End If
        End If

        ' Orders saved with the old route name go to the default route.
        If StrComp(msOrderRoute, DALRIZA_ROUTE, CompareMethod.Text) = 0 Then
            ' The match above uses CompareMethod.Text, so the old name is remapped whatever its
            ' casing; a later save writes the default route.
            msOrderRoute = DEFAULT_ROUTE
        End If

    End Sub

    ''' <summary>
    ''' Text for the plan grids, e.g. "Buy 100 StopMarket 2 Points AboveHigh", or in short hand
    ''' "Buy 100 StopMarket". A quantity given as a percent is shown as its share of the initial
    ''' quantity while in a trade, else as the percent.
    ''' </summary>
    Private Function ITradePlanOrder_OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String Implements ITradePlanOrder.OrderSummary

        Dim sSummary As String
        Dim oContract As IOption

        ' Pieces are appended in a fixed order: action, quantity, order type, then the option
        ' symbol or class, then the offsets unless bShortHand is set.
        sSummary = COrderUtils.OrderActionToString(mnOrderAction) & " "
        ' A fixed quantity wins. With none, in a trade the percent is applied to fInitialQuantity,
        ' so 25 percent of 150 gives "37.5"; out of a trade the text is "25%".
        If mfQuantity > 0 Then
            sSummary &= CStr(mfQuantity)
        ElseIf bInTrade Then
            sSummary &= CStr(fInitialQuantity * mfQuantityPercent / 100)
        Else
            sSummary &= CStr(mfQuantityPercent) & "%"
        End If
        sSummary &= " " & COrderUtils.OrderTypeToString(mnOrderType)

        ' For calls and puts the contract's symbol is shown when one is found at nRec, else the
        ' class text, so the summary of an unsubmitted order depends on the data passed in.
        If IsOptionOrder() Then
            oContract = ITradePlanOrder_GetOptionContract(oDP, nRec)
            If oContract IsNot Nothing Then
                sSummary &= " " & oContract.Symbol
            Else
                sSummary &= " " & COrderUtils.OrderClassToString(mnOrderClass)
            End If
        End If

        If Not bShortHand Then
            ' An offset shows only for a matching order type whose unit is set; a type for which
            ' both tests are true shows the stop offset, then the limit offset.
            If COrderUtils.IsStopOrder(mnOrderType) AndAlso mnStopOffsetUnit <> IOrder.enuOffsetUnit.enuOffsetUnitNone Then
                ' Substring(3) drops the first three characters of the direction's enum member
                ' name, so the text shown is the member name without that prefix.
                sSummary &= " " & CStr(mdStopOffset) & " " & COrderUtils.OffsetUnitToString(mnStopOffsetUnit) & " " & mnStopOffsetDirection.ToString.Substring(3)
            End If
            If COrderUtils.IsLimitOrder(mnOrderType) AndAlso mnLimitOffsetUnit <> IOrder.enuOffsetUnit.enuOffsetUnitNone Then
                sSummary &= " " & CStr(mdLimitOffset) & " " & COrderUtils.OffsetUnitToString(mnLimitOffsetUnit) & " " & mnLimitOffsetDirection.ToString.Substring(3)
            End If
        End If

        Return sSummary

    End Function

    Private Function ITradePlanOrder_Clone() As ITradePlanOrder Implements ITradePlanOrder.Clone

        ' Built through CopyOrderDetails, so the clone also carries Adjusting, AdjustedOffset and
        ' StopTriggered, which ToBinary leaves out, and its own copy of the option contract.
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder

        oOrder.CopyOrderDetails(Me)
        Return oOrder

    End Function

    ''' <summary>
    ''' Compares the stored fields of the two orders in stream order; 0 when all are equal.
    ''' </summary>
    Private Function ITradePlanOrder_CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer Implements ITradePlanOrder.CompareTo

        ' Both arrays come from Fields, so each index holds the same boxed type on both sides,
        ' which Comparer.Default needs in order to compare them.
        Dim aoMine() As Object = Fields(Me)
        Dim aoTheirs() As Object = Fields(oTPOrder)
        Dim i As Integer
        Dim nResult As Integer

        For i = 0 To aoMine.Length - 1
            ' The first differing field decides, comparing the other order's value with this
            ' one's. For example, if the other order is submitted and this one is not, True
            ' against False gives 1.
            nResult = Comparer.Default.Compare(aoTheirs(i), aoMine(i))
            If nResult <> 0 Then Return nResult
        Next

        ' The contract counts only when this order is a submitted call or put. Both missing counts
        ' as equal, one missing gives -1 whichever side it is on, and otherwise the symbols are
        ' compared ordinally, case-sensitive.
        If IsOptionOrder() AndAlso mbOrderSubmitted Then
            If oTPOrder.OptionContract Is Nothing Or moOptionContract Is Nothing Then
                If Not (oTPOrder.OptionContract Is Nothing And moOptionContract Is Nothing) Then Return -1
            Else
                Return String.Compare(oTPOrder.OptionContract.Symbol, moOptionContract.Symbol, StringComparison.Ordinal)
            End If
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Lists the stored fields in ToBinary order: enums cast to Integer and dates to OLE doubles so
    ''' they compare as numbers, and null strings as empty to match what a save and load give. The
    ''' option fields are listed for every class, though ToBinary writes them only for calls and
    ''' puts.
    ''' </summary>
    Private Shared Function Fields(ByVal oOrder As ITradePlanOrder) As Object()
        With oOrder
            Return New Object() {CInt(.OrderClass), .LegID, .OrderSubmitted, .OrderFilled, .OrderError, If(.OrderRoute, ""), If(.OrderToken, ""), If(.OrderNumber, ""), _
                CInt(.OrderEvent), CInt(.OrderAction), CInt(.OrderType), CInt(.OrderTIF), .ATRPeriods, .TimeLimit, .Quantity, .QuantityPercent, .LimitOffset, .StopOffset, _
                .TriggerTime.ToOADate, .SubmittedStopPrice, CInt(.StopOffsetDirection), CInt(.StopOffsetUnit), CInt(.LimitOffsetDirection), CInt(.LimitOffsetUnit), _
                .TriggerAtTime, .AllorNone, .DateSubmitted.ToOADate, .DateExecuted.ToOADate, .SubmittedPrice, .ExecutedPrice, _
                .OptionRoll, .OptionExpiration, .OptionITM, CInt(.OptionOffset), .OptionOffsetAmount}
        End With
    End Function

    ''' <summary>
    ''' Takes every detail of the other order, its option contract as a copy of its own.
    ''' </summary>
    Private Sub ITradePlanOrder_CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder) Implements ITradePlanOrder.CopyOrderDetails

        ' Reads through the interface's properties, so any ITradePlanOrder implementation can be
        ' the source; a new field needs a line here as well as in ToBinary, FromBinary and Fields.
        mnLegID = oTradePlanOrder.LegID
        mnOrderClass = oTradePlanOrder.OrderClass
        mbOrderSubmitted = oTradePlanOrder.OrderSubmitted
        mbOrderFilled = oTradePlanOrder.OrderFilled
        mbOrderError = oTradePlanOrder.OrderError
        msOrderNumber = oTradePlanOrder.OrderNumber
        msOrderToken = oTradePlanOrder.OrderToken
        mnOrderEvent = oTradePlanOrder.OrderEvent
        mnOrderAction = oTradePlanOrder.OrderAction
        mnOrderType = oTradePlanOrder.OrderType
        msOrderRoute = oTradePlanOrder.OrderRoute
        mnOrderTIF = oTradePlanOrder.OrderTIF
        mfQuantity = oTradePlanOrder.Quantity
        mfQuantityPercent = oTradePlanOrder.QuantityPercent
        mnOptionRoll = oTradePlanOrder.OptionRoll
        mnOptionExpiration = oTradePlanOrder.OptionExpiration
        mbOptionITM = oTradePlanOrder.OptionITM
        mnOptionOffset = oTradePlanOrder.OptionOffset
        mfOptionOffsetAmount = oTradePlanOrder.OptionOffsetAmount
        mnStopOffsetDirection = oTradePlanOrder.StopOffsetDirection
        mnStopOffsetUnit = oTradePlanOrder.StopOffsetUnit
        mnLimitOffsetDirection = oTradePlanOrder.LimitOffsetDirection
        mnLimitOffsetUnit = oTradePlanOrder.LimitOffsetUnit
        mdStopOffset = oTradePlanOrder.StopOffset
        mdLimitOffset = oTradePlanOrder.LimitOffset
        mnATRPeriods = oTradePlanOrder.ATRPeriods
        mdDateSubmitted = oTradePlanOrder.DateSubmitted
        mdDateExecuted = oTradePlanOrder.DateExecuted
        mdSubmittedPrice = oTradePlanOrder.SubmittedPrice
        mdSubmittedStopPrice = oTradePlanOrder.SubmittedStopPrice
        mdExecutedPrice = oTradePlanOrder.ExecutedPrice
        mnTimeLimit = oTradePlanOrder.TimeLimit
        mbAdjusting = oTradePlanOrder.Adjusting
        mdAdjustedOffset = oTradePlanOrder.AdjustedOffset
        mbTriggerAtTime = oTradePlanOrder.TriggerAtTime
        mbAllorNone = oTradePlanOrder.AllorNone
        mdTriggerTime = oTradePlanOrder.TriggerTime
        mbStopTriggered = oTradePlanOrder.StopTriggered
        ' A source without a contract clears this order's contract rather than leaving the old one
        ' in place.
        If oTradePlanOrder.OptionContract Is Nothing Then
            moOptionContract = Nothing
        Else
            moOptionContract = oTradePlanOrder.OptionContract.Clone
        End If

    End Sub

    ''' <summary>
    ''' An order needs an action, a type and a quantity (or percent), a stop order a stop offset
    ''' unit and a limit order a limit offset unit. Step and condition numbers show 1-based.
    ''' </summary>
    Private Function ITradePlanOrder_ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean Implements ITradePlanOrder.ValidateOrder

        ' Checks run in this order and stop at the first failure, so sError holds only one
        ' message; on success sError is left as passed in.
        If mnOrderAction = IOrder.enuOrderAction.enuNoAction Then
            sError = modLocalize.TL("An order of condition (%1) in step (%2) has no action.", nCurrentCondition + 1, nCurrentStep + 1)
            Return False
        End If

        If mnOrderType = IOrder.enuOrderType.enuNoOrder Then
            sError = modLocalize.TL("An order of condition (%1) in step (%2) has no order type.", nCurrentCondition + 1, nCurrentStep + 1)
            Return False
        End If

        ' Either value above zero passes, so quantity 0 with percent 25 is valid; both at zero or
        ' below fail.
        If mfQuantity <= 0 And mfQuantityPercent <= 0 Then
            sError = modLocalize.TL("An order of condition (%1) in step (%2) has no quantity.", nCurrentCondition + 1, nCurrentStep + 1)
            Return False
        End If

        ' Only the offset unit is checked, not the offset amount, so a stop order with a unit set
        ' and an offset of 0 passes.
        If (COrderUtils.IsStopOrder(mnOrderType) And mnStopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone) Or _
           (COrderUtils.IsLimitOrder(mnOrderType) And mnLimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone) Then
            sError = modLocalize.TL("An order of condition (%1) in step (%2) has no price offset.", nCurrentCondition + 1, nCurrentStep + 1)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The contract of a call or put order: the one it was placed with, else the one its roll,
    ''' expiration and money offset pick from the chain at the close of nRec. Nothing for other
    ''' orders or when the symbol has no chain.
    ''' </summary>
    Private Function ITradePlanOrder_GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption Implements ITradePlanOrder.GetOptionContract

        Dim oContract As IOptionContract

        If Not IsOptionOrder() Then Return Nothing
        ' A submitted order without a stored contract falls through to a chain lookup, as an
        ' unsubmitted one does.
        If mbOrderSubmitted AndAlso moOptionContract IsNot Nothing Then Return moOptionContract
        ' Only negative record numbers are turned away here; nRec is otherwise used as given to
        ' read the close and date.
        If oDP Is Nothing OrElse oDP.OptionData Is Nothing OrElse nRec < 0 Then Return Nothing

        ' Passes the order's offset amount, in-the-money flag, money offset, expiration and roll,
        ' True for a call and False for a put, and the close, date and symbol of record nRec.
        oContract = oDP.OptionData.GetContractsByInTheMoney(mfOptionOffsetAmount, mbOptionITM, mnOptionOffset, mnOptionExpiration, mnOptionRoll, _
                                                           mnOrderClass = IOrder.enuOrderClass.enuCall, oDP.Close(nRec), oDP.Date(nRec), oDP.Symbol)
        ' No matching contract gives Nothing, which OrderSummary shows as the class text instead
        ' of a symbol.
        If oContract Is Nothing Then Return Nothing
        Return oContract.Contract

    End Function

    ''' <summary>
    ''' ToBinary and FromBinary both branch on this test, so changing which classes count changes
    ''' the saved layout for records already written.
    ''' </summary>
    Private Function IsOptionOrder() As Boolean
        Return mnOrderClass = IOrder.enuOrderClass.enuCall Or mnOrderClass = IOrder.enuOrderClass.enuPut
    End Function

    Private Property ITradePlanOrder_LegID() As Integer Implements ITradePlanOrder.LegID
        Get
            Return mnLegID
        End Get
        Set(ByVal Value As Integer)
            mnLegID = Value
        End Set
    End Property

    ''' <summary>
    ''' Moving between an option class and any other changes whether the option fields and contract
    ''' are saved and whether GetOptionContract returns anything.
    ''' </summary>
    Private Property ITradePlanOrder_OrderClass() As IOrder.enuOrderClass Implements ITradePlanOrder.OrderClass
        Get
            Return mnOrderClass
        End Get
        Set(ByVal Value As IOrder.enuOrderClass)
            mnOrderClass = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderSubmitted() As Boolean Implements ITradePlanOrder.OrderSubmitted
        Get
            Return mbOrderSubmitted
        End Get
        Set(ByVal Value As Boolean)
            mbOrderSubmitted = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderFilled() As Boolean Implements ITradePlanOrder.OrderFilled
        Get
            Return mbOrderFilled
        End Get
        Set(ByVal Value As Boolean)
            mbOrderFilled = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderError() As Boolean Implements ITradePlanOrder.OrderError
        Get
            Return mbOrderError
        End Get
        Set(ByVal Value As Boolean)
            mbOrderError = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderNumber() As String Implements ITradePlanOrder.OrderNumber
        Get
            Return msOrderNumber
        End Get
        Set(ByVal Value As String)
            msOrderNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' The same value can also be written directly through the Friend field msOrderToken, without
    ''' passing through this property.
    ''' </summary>
    Private Property ITradePlanOrder_OrderToken() As String Implements ITradePlanOrder.OrderToken
        Get
            Return msOrderToken
        End Get
        Set(ByVal Value As String)
            msOrderToken = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderEvent() As IOrder.enuOrderEvent Implements ITradePlanOrder.OrderEvent
        Get
            Return mnOrderEvent
        End Get
        Set(ByVal Value As IOrder.enuOrderEvent)
            mnOrderEvent = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderAction() As IOrder.enuOrderAction Implements ITradePlanOrder.OrderAction
        Get
            Return mnOrderAction
        End Get
        Set(ByVal Value As IOrder.enuOrderAction)
            mnOrderAction = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderType() As IOrder.enuOrderType Implements ITradePlanOrder.OrderType
        Get
            Return mnOrderType
        End Get
        Set(ByVal Value As IOrder.enuOrderType)
            mnOrderType = Value
        End Set
    End Property

    ''' <summary>
    ''' Values set here are stored as given; only FromBinary swaps the old route name for the
    ''' default.
    ''' </summary>
    Private Property ITradePlanOrder_OrderRoute() As String Implements ITradePlanOrder.OrderRoute
        Get
            Return msOrderRoute
        End Get
        Set(ByVal Value As String)
            msOrderRoute = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OrderTIF() As IOrder.enuTimeInForce Implements ITradePlanOrder.OrderTIF
        Get
            Return mnOrderTIF
        End Get
        Set(ByVal Value As IOrder.enuTimeInForce)
            mnOrderTIF = Value
        End Set
    End Property

    Private Property ITradePlanOrder_Quantity() As Single Implements ITradePlanOrder.Quantity
        Get
            Return mfQuantity
        End Get
        Set(ByVal Value As Single)
            mfQuantity = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only when Quantity is not above zero, as OrderSummary shows.
    ''' </summary>
    Private Property ITradePlanOrder_QuantityPercent() As Single Implements ITradePlanOrder.QuantityPercent
        Get
            Return mfQuantityPercent
        End Get
        Set(ByVal Value As Single)
            mfQuantityPercent = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OptionRoll() As Integer Implements ITradePlanOrder.OptionRoll
        Get
            Return mnOptionRoll
        End Get
        Set(ByVal Value As Integer)
            mnOptionRoll = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OptionExpiration() As Integer Implements ITradePlanOrder.OptionExpiration
        Get
            Return mnOptionExpiration
        End Get
        Set(ByVal Value As Integer)
            mnOptionExpiration = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OptionITM() As Boolean Implements ITradePlanOrder.OptionITM
        Get
            Return mbOptionITM
        End Get
        Set(ByVal Value As Boolean)
            mbOptionITM = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OptionOffset() As IOptionable.enuMoneyOffset Implements ITradePlanOrder.OptionOffset
        Get
            Return mnOptionOffset
        End Get
        Set(ByVal Value As IOptionable.enuMoneyOffset)
            mnOptionOffset = Value
        End Set
    End Property

    Private Property ITradePlanOrder_OptionOffsetAmount() As Single Implements ITradePlanOrder.OptionOffsetAmount
        Get
            Return mfOptionOffsetAmount
        End Get
        Set(ByVal Value As Single)
            mfOptionOffsetAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the reference as given, unlike CopyOrderDetails, which clones it;
    ''' GetOptionContract returns this contract only once the order is submitted.
    ''' </summary>
    Private Property ITradePlanOrder_OptionContract() As IOption Implements ITradePlanOrder.OptionContract
        Get
            Return moOptionContract
        End Get
        Set(ByVal Value As IOption)
            moOptionContract = Value
        End Set
    End Property

    Private Property ITradePlanOrder_StopOffsetDirection() As IOrder.enuOffsetDirection Implements ITradePlanOrder.StopOffsetDirection
        Get
            Return mnStopOffsetDirection
        End Get
        Set(ByVal Value As IOrder.enuOffsetDirection)
            mnStopOffsetDirection = Value
        End Set
    End Property

    Private Property ITradePlanOrder_StopOffsetUnit() As IOrder.enuOffsetUnit Implements ITradePlanOrder.StopOffsetUnit
        Get
            Return mnStopOffsetUnit
        End Get
        Set(ByVal Value As IOrder.enuOffsetUnit)
            mnStopOffsetUnit = Value
        End Set
    End Property

    Private Property ITradePlanOrder_LimitOffsetDirection() As IOrder.enuOffsetDirection Implements ITradePlanOrder.LimitOffsetDirection
        Get
            Return mnLimitOffsetDirection
        End Get
        Set(ByVal Value As IOrder.enuOffsetDirection)
            mnLimitOffsetDirection = Value
        End Set
    End Property

    Private Property ITradePlanOrder_LimitOffsetUnit() As IOrder.enuOffsetUnit Implements ITradePlanOrder.LimitOffsetUnit
        Get
            Return mnLimitOffsetUnit
        End Get
        Set(ByVal Value As IOrder.enuOffsetUnit)
            mnLimitOffsetUnit = Value
        End Set
    End Property

    Private Property ITradePlanOrder_StopOffset() As Double Implements ITradePlanOrder.StopOffset
        Get
            Return mdStopOffset
        End Get
        Set(ByVal Value As Double)
            mdStopOffset = Value
        End Set
    End Property

    Private Property ITradePlanOrder_LimitOffset() As Double Implements ITradePlanOrder.LimitOffset
        Get
            Return mdLimitOffset
        End Get
        Set(ByVal Value As Double)
            mdLimitOffset = Value
        End Set
    End Property

    Private Property ITradePlanOrder_ATRPeriods() As Integer Implements ITradePlanOrder.ATRPeriods
        Get
            Return mnATRPeriods
        End Get
        Set(ByVal Value As Integer)
            mnATRPeriods = Value
        End Set
    End Property

    Private Property ITradePlanOrder_DateSubmitted() As Date Implements ITradePlanOrder.DateSubmitted
        Get
            Return mdDateSubmitted
        End Get
        Set(ByVal Value As Date)
            mdDateSubmitted = Value
        End Set
    End Property

    Private Property ITradePlanOrder_DateExecuted() As Date Implements ITradePlanOrder.DateExecuted
        Get
            Return mdDateExecuted
        End Get
        Set(ByVal Value As Date)
            mdDateExecuted = Value
        End Set
    End Property

    Private Property ITradePlanOrder_SubmittedPrice() As Double Implements ITradePlanOrder.SubmittedPrice
        Get
            Return mdSubmittedPrice
        End Get
        Set(ByVal Value As Double)
            mdSubmittedPrice = Value
        End Set
    End Property

    Private Property ITradePlanOrder_SubmittedStopPrice() As Double Implements ITradePlanOrder.SubmittedStopPrice
        Get
            Return mdSubmittedStopPrice
        End Get
        Set(ByVal Value As Double)
            mdSubmittedStopPrice = Value
        End Set
    End Property

    Private Property ITradePlanOrder_ExecutedPrice() As Double Implements ITradePlanOrder.ExecutedPrice
        Get
            Return mdExecutedPrice
        End Get
        Set(ByVal Value As Double)
            mdExecutedPrice = Value
        End Set
    End Property

    Private Property ITradePlanOrder_TimeLimit() As Integer Implements ITradePlanOrder.TimeLimit
        Get
            Return mnTimeLimit
        End Get
        Set(ByVal Value As Integer)
            mnTimeLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Not saved by ToBinary, so it reads back False after a load, while Clone keeps it.
    ''' </summary>
    Private Property ITradePlanOrder_Adjusting() As Boolean Implements ITradePlanOrder.Adjusting
        Get
            Return mbAdjusting
        End Get
        Set(ByVal Value As Boolean)
            mbAdjusting = Value
        End Set
    End Property

    ''' <summary>
    ''' Not saved by ToBinary, so it reads back 0 after a load; CompareTo ignores it.
    ''' </summary>
    Private Property ITradePlanOrder_AdjustedOffset() As Double Implements ITradePlanOrder.AdjustedOffset
        Get
            Return mdAdjustedOffset
        End Get
        Set(ByVal Value As Double)
            mdAdjustedOffset = Value
        End Set
    End Property

    Private Property ITradePlanOrder_TriggerAtTime() As Boolean Implements ITradePlanOrder.TriggerAtTime
        Get
            Return mbTriggerAtTime
        End Get
        Set(ByVal Value As Boolean)
            mbTriggerAtTime = Value
        End Set
    End Property

    Private Property ITradePlanOrder_AllorNone() As Boolean Implements ITradePlanOrder.AllorNone
        Get
            Return mbAllorNone
        End Get
        Set(ByVal Value As Boolean)
            mbAllorNone = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as an OLE Automation double and compared in that form by CompareTo.
    ''' </summary>
    Private Property ITradePlanOrder_TriggerTime() As Date Implements ITradePlanOrder.TriggerTime
        Get
            Return mdTriggerTime
        End Get
        Set(ByVal Value As Date)
            mdTriggerTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Not saved by ToBinary, so it reads back False after a load; CompareTo ignores it, while
    ''' Clone keeps it.
    ''' </summary>
    Private Property ITradePlanOrder_StopTriggered() As Boolean Implements ITradePlanOrder.StopTriggered
        Get
            Return mbStopTriggered
        End Get
        Set(ByVal Value As Boolean)
            mbStopTriggered = Value
        End Set
    End Property

End Class
