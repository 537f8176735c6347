' Holds one brokerage order's state behind the IOrder interface: account, instrument and
' underlyer, bar and order dates, prices, quantities and status, plus an option contract when the
' symbol type is option. Values come in through the interface setters, through CopyProperties from
' another IOrder, or through FromBinary from a stream. They go out through the getters, Clone and
' ToBinary, and ToBinary's field order must match FromBinary's exactly. The setters normalize some
' input, while CopyProperties and FromBinary write the private fields directly. CompareTo ranks
' two orders field by field, with the first difference deciding.
Option Strict On
Option Explicit On

Imports VTBase70
''' <summary>
''' Deriving from MarshalByRefObject means another application domain gets a proxy to this object
''' rather than a copy, so its calls read and change this instance.
''' </summary>
Public Class COrder
	Inherits MarshalByRefObject
	Implements IOrder

	Private msAccountName As String
	Private msSymbol As String
	Private msCountry As String

	''' <summary>
	''' The underlyer fields describe the instrument behind the order's symbol; CompareTo, Clone,
	''' CopyProperties and the binary methods all carry them alongside the main symbol fields.
	''' </summary>
	Private msExchange As String
	Private mnSymbolType As enuSymbolType
	Private msUnderlyerSymbol As String
	Private msUnderlyerCountry As String
	Private msUnderlyerExchange As String
	Private mnUnderlyerSymbolType As enuSymbolType

	Private mdPriceFactor As Double
	Private mdMargin As Double
    Private mnPeriodicity As enuPeriodicity
	Private mnCompression As Short
	''' <summary>
	''' FromBinary and CopyProperties fill this object when the symbol type is option. For other
	''' orders it can hold a reference shared with another order, because CopyProperties and the
	''' OptionContract setter store references, not copies.
	''' </summary>
	Private moOption As IOption

	Private mbAcknowledged As Boolean
	Private mdBarExecutedDate As Date
	Private mdBarSubmittedDate As Date
	Private mdOrderDate As Date
    Private mdOrderAtTime As Date
	Private mdExecutionDate As Date
	Private mdExecutionPrice As Double
	Private msOrderNumber As String
	Private msToken As String
	Private msMessage As String
	Private mnOrderClass As IOrder.enuOrderClass
	Private mnOrderEvent As IOrder.enuOrderEvent
	Private mnOrderAction As IOrder.enuOrderAction
	Private mnOrderType As IOrder.enuOrderType
	Private msRoute As String
	Private mdLastPrice As Double
	Private mdCommission As Double
	Private mdTrailOffset As Double
    ''' <summary>
    ''' Quantities are Single, and ToBinary writes them as four-byte floats that FromBinary reads
    ''' back with ReadSingle.
    ''' </summary>
    Private mfQuantity As Single
    Private mfQuantityFilled As Single
    ''' <summary>
    ''' QuantityFilledLast, QuantityRemaining and QuantityInPosition are not in the binary stream,
    ''' so FromBinary leaves whatever values these fields already had.
    ''' </summary>
    Private mfQuantityFilledLast As Single
    Private mfQuantityRemaining As Single
    Private mfQuantityInPosition As Single
    Private mbReplaceable As Boolean
	Private mdLimitPrice As Double
	Private mdStopPrice As Double
	''' <summary>
	''' Clone and CopyProperties carry this flag, but CompareTo ignores it and the binary stream
	''' doesn't include it.
	''' </summary>
	Private mbStopLossType As Boolean
	Private mnTimeInForce As IOrder.enuTimeInForce
    ''' <summary>
    ''' Written and read by the binary methods and reachable through the Friend TimeLimit property;
    ''' CompareTo doesn't look at it.
    ''' </summary>
    Private mnTimeLimit As Integer
    Private mbSubmitted As Boolean

    ''' <summary>
    ''' Remoting asks for a lifetime lease when the object is first marshalled; returning Nothing
    ''' gives it an unlimited lease, so the proxy held in another domain doesn't lose its target
    ''' while idle.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object

        ' Passed to the exception filter and then appended to the logged stack; the same pattern
        ' repeats in CompareTo and ToBinary.
        Dim sStackTrace As String = String.Empty

        Try

            Return Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace) = True
            ' Runs only when FilterNativeException returns True; any other exception propagates to
            ' the caller. After logging, the function still ends with a Nothing result.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Walks a fixed list of fields and returns at the first one that differs, so earlier fields
    ''' outrank later ones: AccountName outranks Acknowledged, and so on. Each comparison puts the
    ''' other order's value first. For example, if the other order has Commission 5 and this one has
    ''' 3, the result is 1.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements System.IComparable.CompareTo

        Dim nReturn As Integer

        Dim sStackTrace As String = String.Empty

        Try

            ' A missing or non-IOrder argument always ranks as -1, whichever side it is on.
            If oObject Is Nothing Then
                Return -1
            End If

            If TypeOf oObject Is IOrder = False Then
                Return -1
            End If

            Dim oSig As IOrder
            oSig = CType(oObject, IOrder)

            ' String fields go through String.Compare, so a field never set (Nothing) sorts
            ' before any text.
            nReturn = String.Compare(oSig.AccountName, Me.msAccountName)
            If nReturn <> 0 Then Return nReturn

            ' Boolean.CompareTo puts False before True, so an acknowledged other order against an
            ' unacknowledged one gives 1.
            nReturn = oSig.Acknowledged.CompareTo(Me.mbAcknowledged)
            If nReturn <> 0 Then Return nReturn

            ' Dates compare by their ticks; an unset Date holds the type's minimum value and ranks
            ' before any real date.
            nReturn = oSig.BarExecutedDate.CompareTo(Me.mdBarExecutedDate)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.BarSubmittedDate.CompareTo(Me.mdBarSubmittedDate)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.Commission.CompareTo(Me.mdCommission)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.Compression.CompareTo(Me.mnCompression)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.Country, Me.msCountry)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.Exchange, Me.msExchange)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.ExecutionDate.CompareTo(Me.mdExecutionDate)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.ExecutionPrice.CompareTo(Me.mdExecutionPrice)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.Margin.CompareTo(Me.mdMargin)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.Message, Me.msMessage)
            If nReturn <> 0 Then Return nReturn

            ' Enum values compare by their underlying numbers, not by name.
            nReturn = oSig.OrderClass.CompareTo(Me.mnOrderClass)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.OrderAction.CompareTo(Me.mnOrderAction)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.OrderAtTime.CompareTo(Me.mdOrderAtTime)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.OrderDate.CompareTo(Me.mdOrderDate)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.OrderEvent.CompareTo(Me.mnOrderEvent)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.OrderNumber, Me.msOrderNumber)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.OrderType.CompareTo(Me.mnOrderType)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.Periodicity.CompareTo(Me.mnPeriodicity)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.LastPrice.CompareTo(Me.mdLastPrice)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.PriceFactor.CompareTo(Me.mdPriceFactor)
            If nReturn <> 0 Then Return nReturn

            ' Single.CompareTo ranks NaN below every number, so a NaN quantity doesn't stop the
            ' comparison from producing a definite order.
            nReturn = oSig.Quantity.CompareTo(Me.mfQuantity)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.QuantityFilled.CompareTo(Me.mfQuantityFilled)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.QuantityFilledLast.CompareTo(Me.mfQuantityFilledLast)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.QuantityRemaining.CompareTo(Me.mfQuantityRemaining)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.QuantityInPosition.CompareTo(Me.mfQuantityInPosition)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.Replaceable.CompareTo(Me.mbReplaceable)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.Route, Me.msRoute)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.LimitPrice.CompareTo(Me.mdLimitPrice)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.StopPrice.CompareTo(Me.mdStopPrice)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.Symbol, Me.msSymbol)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.SymbolType.CompareTo(Me.mnSymbolType)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.TimeInForce.CompareTo(Me.mnTimeInForce)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.Token, Me.msToken)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.TrailOffset.CompareTo(Me.mdTrailOffset)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.Submitted.CompareTo(Me.mbSubmitted)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.UnderlyerCountry, Me.msUnderlyerCountry)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.UnderlyerExchange, Me.msUnderlyerExchange)
            If nReturn <> 0 Then Return nReturn

            nReturn = String.Compare(oSig.UnderlyerSymbol, Me.msUnderlyerSymbol)
            If nReturn <> 0 Then Return nReturn

            nReturn = oSig.UnderlyerSymbolType.CompareTo(Me.mnUnderlyerSymbolType)
            If nReturn <> 0 Then Return nReturn

            ' Only when both orders hold a contract is the ranking handed to the contract's own
            ' CompareTo.
            If oSig.OptionContract IsNot Nothing AndAlso Me.moOption IsNot Nothing Then

                nReturn = oSig.OptionContract.CompareTo(Me.moOption)
                If nReturn <> 0 Then Return nReturn

            End If

            ' When exactly one side holds a contract, the order without one is the smaller. When
            ' neither holds one, the 0 from the last field comparison stands.
            If oSig.OptionContract IsNot Nothing AndAlso Me.moOption Is Nothing Then
                nReturn = 1
            ElseIf Not Me.moOption Is Nothing AndAlso oSig.OptionContract Is Nothing Then
                nReturn = -1
            End If

            ' Reaching this line means every compared field matched, unless the contract check
            ' above set 1 or -1; StopLossType and TimeLimit play no part.
            Return nReturn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace) = True
            ' When the filter accepts, the exception is logged and the function returns 0, so the
            ' two orders then rank as equal.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a new COrder and fills it through its IOrder setters rather than its fields. The
    ''' setters' rules therefore apply to the copy: date setters pass values through
    ''' CDBUtils.CleanDate, and OrderNumber, Token, Message and Route turn Nothing into "".
    ''' </summary>
    Private Function IOrder_Clone() As IOrder Implements VTBase70.IOrder.Clone

        Dim oOrderClone As IOrder

        ' The copy starts with default field values, and any field not assigned below keeps its
        ' default.
        oOrderClone = New COrder

        'Let's Clone
        With oOrderClone
            .AccountName = msAccountName
            .Symbol = msSymbol
            .Country = msCountry

            .Exchange = msExchange
            .SymbolType = mnSymbolType
            .UnderlyerSymbol = msUnderlyerSymbol
            .UnderlyerCountry = msUnderlyerCountry
            .UnderlyerExchange = msUnderlyerExchange
            .UnderlyerSymbolType = mnUnderlyerSymbolType

            .PriceFactor = mdPriceFactor
            .Margin = mdMargin
            .Periodicity = mnPeriodicity
            .Compression = mnCompression
            ' Copies the contract reference first, so non-option orders share one contract object
            ' with their clone.
            .OptionContract = moOption

            .Acknowledged = mbAcknowledged
            .BarExecutedDate = mdBarExecutedDate
            .BarSubmittedDate = mdBarSubmittedDate
            .OrderDate = mdOrderDate
            .OrderAtTime = mdOrderAtTime
            .ExecutionDate = mdExecutionDate
            .ExecutionPrice = mdExecutionPrice
            .OrderNumber = msOrderNumber
            .Token = msToken
            .Message = msMessage
            .OrderClass = mnOrderClass
            .OrderEvent = mnOrderEvent
            .OrderAction = mnOrderAction
            .OrderType = mnOrderType
            .Route = msRoute
            .LastPrice = mdLastPrice
            .Commission = mdCommission
            .TrailOffset = mdTrailOffset
            .Quantity = mfQuantity
            .QuantityFilled = mfQuantityFilled
            .QuantityFilledLast = mfQuantityFilledLast
            .QuantityRemaining = mfQuantityRemaining
            .QuantityInPosition = mfQuantityInPosition
            .Replaceable = mbReplaceable
            .LimitPrice = mdLimitPrice
            .StopPrice = mdStopPrice
            .TimeInForce = mnTimeInForce
            .Submitted = mbSubmitted
            .StopLossType = mbStopLossType


            ' For option orders, the shared reference is replaced by a separate copy from the
            ' contract's own Clone, so changing the clone's contract leaves this order's contract
            ' untouched.
            If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then

                .OptionContract = moOption.Clone

            End If

        End With

        ' The caller gets an independent COrder, apart from any shared contract reference noted
        ' above.
        Return oOrderClone

    End Function

    ''' <summary>
    ''' Assigns the source's values straight to the private fields, so unlike Clone it skips
    ''' CleanDate and the Nothing-to-"" rule of the string setters. The contract is the exception:
    ''' an option order keeps its own contract object and has that object copy the source contract's
    ''' values.
    ''' </summary>
    Private Sub IOrder_CopyProperties(ByVal oOrderSource As IOrder) Implements IOrder.CopyProperties

        'This is a copy function to copy an external order object to internal private fields.

        msAccountName = oOrderSource.AccountName
        msSymbol = oOrderSource.Symbol
        msCountry = oOrderSource.Country

        msExchange = oOrderSource.Exchange
        ' SymbolType has to be copied before the two contract checks further down, because both
        ' test the newly copied type rather than the old one.
        mnSymbolType = oOrderSource.SymbolType
        msUnderlyerSymbol = oOrderSource.UnderlyerSymbol
        msUnderlyerCountry = oOrderSource.UnderlyerCountry
        msUnderlyerExchange = oOrderSource.UnderlyerExchange
        mnUnderlyerSymbolType = oOrderSource.UnderlyerSymbolType

        mdPriceFactor = oOrderSource.PriceFactor
        mdMargin = oOrderSource.Margin
        mnPeriodicity = oOrderSource.Periodicity
        mnCompression = oOrderSource.Compression
        ' Other orders share the source's contract object; an option order keeps its own, which
        ' takes the source's values below.
        If mnSymbolType <> enuSymbolType.enuSymbolTypeOption Then moOption = oOrderSource.OptionContract

        mbAcknowledged = oOrderSource.Acknowledged
        mdBarExecutedDate = oOrderSource.BarExecutedDate
        mdBarSubmittedDate = oOrderSource.BarSubmittedDate
        mdLastPrice = oOrderSource.LastPrice
        mdCommission = oOrderSource.Commission
        mdLimitPrice = oOrderSource.LimitPrice
        mdStopPrice = oOrderSource.StopPrice
        mdTrailOffset = oOrderSource.TrailOffset
        mdExecutionDate = oOrderSource.ExecutionDate
        mdExecutionPrice = oOrderSource.ExecutionPrice

        msMessage = oOrderSource.Message
        mnOrderClass = oOrderSource.OrderClass
        mnOrderAction = oOrderSource.OrderAction
        mdOrderAtTime = oOrderSource.OrderAtTime
        mdOrderDate = oOrderSource.OrderDate
        mnOrderEvent = oOrderSource.OrderEvent
        msOrderNumber = oOrderSource.OrderNumber
        mnOrderType = oOrderSource.OrderType
        mfQuantity = oOrderSource.Quantity
        mfQuantityFilled = oOrderSource.QuantityFilled
        mfQuantityFilledLast = oOrderSource.QuantityFilledLast
        mfQuantityRemaining = oOrderSource.QuantityRemaining
        mfQuantityInPosition = oOrderSource.QuantityInPosition
        mbReplaceable = oOrderSource.Replaceable
        msRoute = oOrderSource.Route
        mnTimeInForce = oOrderSource.TimeInForce
        msToken = oOrderSource.Token
        mbSubmitted = oOrderSource.Submitted
        mbStopLossType = oOrderSource.StopLossType

        ' A new COption is created only when this order holds no contract yet.
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then


            If moOption Is Nothing = True Then
                moOption = New COption
            End If

            ' The source's OptionContract is passed to the contract's own CopyProperties, which
            ' copies its values into this order's object instead of sharing the reference.
            moOption.CopyProperties(oOrderSource.OptionContract)

        End If

    End Sub

    ''' <summary>
    ''' Reads the fields in exactly the order IOrder_ToBinary writes them, so adding, removing or
    ''' reordering a field needs the same change in both methods. Otherwise every later field is
    ''' read from the wrong bytes. Fields missing from the stream keep their current values.
    ''' </summary>
    Private Sub IOrder_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IOrder.FromBinary

        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        ' Enums travel as two-byte integers and are cast back here; this depends on ToBinary's
        ' CShort writes.
        mnSymbolType = CType(oReader.ReadInt16, enuSymbolType)
        msUnderlyerSymbol = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerCountry = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerExchange = CBinaryUtils.StringFromBinary(oReader)
        mnUnderlyerSymbolType = CType(oReader.ReadInt16, enuSymbolType)
        mnPeriodicity = CType(oReader.ReadInt16, enuPeriodicity)
        ' Compression is already a Short, so its two bytes are read directly.
        mnCompression = oReader.ReadInt16
        msOrderNumber = CBinaryUtils.StringFromBinary(oReader)
        msToken = CBinaryUtils.StringFromBinary(oReader)
        msMessage = CBinaryUtils.StringFromBinary(oReader)
        msRoute = CBinaryUtils.StringFromBinary(oReader)
        mnOrderClass = CType(CType(oReader.ReadInt16, System.Int16), IOrder.enuOrderClass)
        mnOrderAction = CType(CType(oReader.ReadInt16, System.Int16), IOrder.enuOrderAction)
        mnOrderType = CType(CType(oReader.ReadInt16, System.Int16), IOrder.enuOrderType)
        mnOrderEvent = CType(CType(oReader.ReadInt16, System.Int16), IOrder.enuOrderEvent)
        mnTimeInForce = CType(CType(oReader.ReadInt16, System.Int16), IOrder.enuTimeInForce)
        ' TimeLimit is an Integer, written as four bytes, so it needs ReadInt32 rather than
        ' ReadInt16.
        mnTimeLimit = oReader.ReadInt32()
        mbAcknowledged = oReader.ReadBoolean
        ' Dates travel as OLE Automation doubles from ToOADate and are converted back with
        ' Date.FromOADate.
        mdBarExecutedDate = Date.FromOADate(oReader.ReadDouble)
        mdBarSubmittedDate = Date.FromOADate(oReader.ReadDouble)
        mdOrderDate = Date.FromOADate(oReader.ReadDouble)
        mdExecutionDate = Date.FromOADate(oReader.ReadDouble)
        mdOrderAtTime = Date.FromOADate(oReader.ReadDouble)
        mdExecutionPrice = oReader.ReadDouble
        mdPriceFactor = oReader.ReadDouble
        mdMargin = oReader.ReadDouble
        mdLastPrice = oReader.ReadDouble
        mdLimitPrice = oReader.ReadDouble
        mdStopPrice = oReader.ReadDouble
        mfQuantity = oReader.ReadSingle
        mfQuantityFilled = oReader.ReadSingle
        mdCommission = oReader.ReadDouble
        ' Submitted is the last order field in the stream; anything after it belongs to the option
        ' contract.
        mbSubmitted = oReader.ReadBoolean

        ' When the order is an option, its contract's bytes follow directly. A new COption is
        ' created on every read, replacing any contract the order held before, and that object's
        ' FromBinary must consume exactly what its ToBinary wrote.
        If Me.mnSymbolType = VTBase70.enuSymbolType.enuSymbolTypeOption Then
            Me.moOption = New VTBase70.COption
            Me.moOption.FromBinary(oReader)
        End If

    End Sub

    ''' <summary>
    ''' Writes the fields in the order IOrder_FromBinary reads them. Strings that are Nothing are
    ''' written as "". An option order writes its contract after the order's own fields.
    ''' </summary>
    Private Sub IOrder_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements IOrder.ToBinary

        Dim sStackTrace As String = String.Empty

        Try

            ' BinaryWriter.Write(String) throws on Nothing, so each unset string is written as "".
            ' A string that was Nothing therefore comes back through FromBinary as an empty
            ' string, not Nothing.
            For Each sValue As String In New String() {msAccountName, msSymbol, msCountry, msExchange}
                oWriter.Write(If(sValue, ""))
            Next
            ' CShort fixes each enum at two bytes to match the ReadInt16 calls in FromBinary.
            oWriter.Write(CShort(mnSymbolType))
            For Each sValue As String In New String() {msUnderlyerSymbol, msUnderlyerCountry, msUnderlyerExchange}
                oWriter.Write(If(sValue, ""))
            Next
            oWriter.Write(CShort(mnUnderlyerSymbolType))
            oWriter.Write(CShort(mnPeriodicity))
            ' mnCompression is a Short, so this call already writes two bytes.
            oWriter.Write(mnCompression)
            For Each sValue As String In New String() {msOrderNumber, msToken, msMessage, msRoute}
                oWriter.Write(If(sValue, ""))
            Next
            oWriter.Write(CShort(mnOrderClass))
            oWriter.Write(CShort(mnOrderAction))
            oWriter.Write(CShort(mnOrderType))
            oWriter.Write(CShort(mnOrderEvent))
            oWriter.Write(CShort(mnTimeInForce))
            ' Written as a four-byte Integer, matching ReadInt32 on the reading side.
            oWriter.Write(mnTimeLimit)
            oWriter.Write(mbAcknowledged)
            ' Dates go out as OLE Automation doubles so that FromBinary can rebuild them with
            ' Date.FromOADate.
            oWriter.Write(mdBarExecutedDate.ToOADate)
            oWriter.Write(mdBarSubmittedDate.ToOADate)
            oWriter.Write(mdOrderDate.ToOADate)
            oWriter.Write(mdExecutionDate.ToOADate)
            oWriter.Write(mdOrderAtTime.ToOADate)
            oWriter.Write(mdExecutionPrice)
            oWriter.Write(mdPriceFactor)
            oWriter.Write(mdMargin)
            oWriter.Write(mdLastPrice)
            oWriter.Write(mdLimitPrice)
            oWriter.Write(mdStopPrice)
            ' Both quantities are written as four-byte Singles, matching ReadSingle in FromBinary.
            oWriter.Write(mfQuantity)
            oWriter.Write(mfQuantityFilled)
            oWriter.Write(mdCommission)
            oWriter.Write(mbSubmitted)

            ' The contract is written only for option orders, so the reader decides whether to
            ' expect it from the SymbolType it has already read.
            If mnSymbolType = VTBase70.enuSymbolType.enuSymbolTypeOption Then
                moOption.ToBinary(oWriter)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace) = True
            ' If the filter accepts a failure partway through, the exception is logged and not
            ' rethrown; the bytes already written stay in the stream.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' The IOrder members are Private, so callers reach them only through an IOrder reference. This
    ''' setter stores Nothing as given, unlike OrderNumber, Route, Token and Message.
    ''' </summary>
    Private Property IOrder_AccountName() As String Implements IOrder.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal Value As String)
            msAccountName = Value
        End Set
    End Property

    Private Property IOrder_Symbol() As String Implements IOrder.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Private Property IOrder_Country() As String Implements IOrder.Country
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    Private Property IOrder_Exchange() As String Implements IOrder.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property

    Private Property IOrder_SymbolType() As enuSymbolType Implements IOrder.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Private Property IOrder_UnderlyerSymbol() As String Implements IOrder.UnderlyerSymbol
        Get
            Return msUnderlyerSymbol
        End Get
        Set(ByVal Value As String)
            msUnderlyerSymbol = Value
        End Set
    End Property

    Private Property IOrder_UnderlyerCountry() As String Implements IOrder.UnderlyerCountry
        Get
            Return msUnderlyerCountry
        End Get
        Set(ByVal Value As String)
            msUnderlyerCountry = Value
        End Set
    End Property

    Private Property IOrder_UnderlyerExchange() As String Implements IOrder.UnderlyerExchange
        Get
            Return msUnderlyerExchange
        End Get
        Set(ByVal Value As String)
            msUnderlyerExchange = Value
        End Set
    End Property

    Private Property IOrder_UnderlyerSymbolType() As enuSymbolType Implements IOrder.UnderlyerSymbolType
        Get
            Return mnUnderlyerSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnUnderlyerSymbolType = Value
        End Set
    End Property

    Private Property IOrder_PriceFactor() As Double Implements IOrder.PriceFactor
        Get
            Return mdPriceFactor
        End Get
        Set(ByVal Value As Double)
            mdPriceFactor = Value
        End Set
    End Property

    Private Property IOrder_Margin() As Double Implements IOrder.Margin
        Get
            Return mdMargin
        End Get
        Set(ByVal Value As Double)
            mdMargin = Value
        End Set
    End Property

    Private Property IOrder_Periodicity() As enuPeriodicity Implements IOrder.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Private Property IOrder_Compression() As Short Implements IOrder.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the reference as given; an order assigned a contract this way shares that
    ''' object with the caller.
    ''' </summary>
    Private Property IOrder_OptionContract() As IOption Implements IOrder.OptionContract
        Get
            Return moOption
        End Get
        Set(ByVal Value As IOption)
            moOption = Value
        End Set
    End Property

    Private Property IOrder_BarSubmittedDate() As Date Implements IOrder.BarSubmittedDate
        Get
            Return mdBarSubmittedDate
        End Get
        Set(ByVal Value As Date)
            ' All four of BarSubmittedDate, BarExecutedDate, ExecutionDate and OrderDate pass
            ' through CDBUtils.CleanDate before storing. CopyProperties and FromBinary write these
            ' fields directly and skip this step.
            mdBarSubmittedDate = CDBUtils.CleanDate(Value)
        End Set
    End Property

    Private Property IOrder_BarExecutedDate() As Date Implements IOrder.BarExecutedDate
        Get
            Return mdBarExecutedDate
        End Get
        Set(ByVal Value As Date)
            mdBarExecutedDate = CDBUtils.CleanDate(Value)
        End Set
    End Property

    Private Property IOrder_Acknowledged() As Boolean Implements IOrder.Acknowledged
        Get
            Return mbAcknowledged
        End Get
        Set(ByVal Value As Boolean)
            mbAcknowledged = Value
        End Set
    End Property

    Private Property IOrder_ExecutionDate() As Date Implements IOrder.ExecutionDate
        Get
            Return mdExecutionDate
        End Get
        Set(ByVal Value As Date)
            mdExecutionDate = CDBUtils.CleanDate(Value)
        End Set
    End Property

    Private Property IOrder_ExecutionPrice() As Double Implements IOrder.ExecutionPrice
        Get
            Return mdExecutionPrice
        End Get
        Set(ByVal Value As Double)
            mdExecutionPrice = Value
        End Set
    End Property

    Private Property IOrder_OrderClass() As IOrder.enuOrderClass Implements IOrder.OrderClass
        Get
            Return mnOrderClass
        End Get
        Set(ByVal Value As IOrder.enuOrderClass)
            mnOrderClass = Value
        End Set
    End Property

    Private Property IOrder_OrderEvent() As IOrder.enuOrderEvent Implements IOrder.OrderEvent
        Get
            Return mnOrderEvent
        End Get
        Set(ByVal Value As IOrder.enuOrderEvent)
            mnOrderEvent = Value
        End Set
    End Property

    Private Property IOrder_OrderAction() As IOrder.enuorderaction Implements IOrder.OrderAction
        Get
            Return mnOrderAction
        End Get
        Set(ByVal Value As IOrder.enuorderaction)
            mnOrderAction = Value
        End Set
    End Property

    Private Property IOrder_OrderDate() As Date Implements IOrder.OrderDate
        Get
            Return mdOrderDate
        End Get
        Set(ByVal Value As Date)
            mdOrderDate = CDBUtils.CleanDate(Value)
        End Set
    End Property

    Private Property IOrder_OrderNumber() As String Implements IOrder.OrderNumber
        Get
            Return msOrderNumber
        End Get
        Set(ByVal Value As String)
            ' Nothing is stored as "", so after this setter the getter never returns Nothing.
            If Value Is Nothing = False Then
                msOrderNumber = Value
            Else
                msOrderNumber = ""
            End If
        End Set
    End Property

    Private Property IOrder_OrderType() As IOrder.enuOrderType Implements IOrder.OrderType
        Get
            Return mnOrderType
        End Get
        Set(ByVal Value As IOrder.enuOrderType)
            mnOrderType = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared Friend rather than Private, so code in the same assembly can call TimeLimit
    ''' directly on a COrder as well as through IOrder.
    ''' </summary>
    Friend Property TimeLimit() As Integer Implements IOrder.TimeLimit
        Get
            Return mnTimeLimit
        End Get
        Set(ByVal nTimeLimit As Integer)
            mnTimeLimit = nTimeLimit
        End Set
    End Property

    Private Property IOrder_LastPrice() As Double Implements IOrder.LastPrice
        Get
            Return mdLastPrice
        End Get
        Set(ByVal Value As Double)
            mdLastPrice = Value
        End Set
    End Property

    Private Property IOrder_Commission() As Double Implements IOrder.Commission
        Get
            Return mdCommission
        End Get
        Set(ByVal Value As Double)
            mdCommission = Value
        End Set
    End Property

    Private Property IOrder_TrailOffset() As Double Implements IOrder.TrailOffset
        Get
            Return mdTrailOffset
        End Get
        Set(ByVal Value As Double)
            mdTrailOffset = Value
        End Set
    End Property

    Private Property IOrder_Quantity() As Single Implements IOrder.Quantity
        Get
            Return mfQuantity
        End Get
        Set(ByVal Value As Single)
            mfQuantity = Value
        End Set
    End Property

    Private Property IOrder_Replaceable() As Boolean Implements IOrder.Replaceable
        Get
            Return mbReplaceable
        End Get
        Set(ByVal Value As Boolean)
            mbReplaceable = Value
        End Set
    End Property

    Private Property IOrder_Route() As String Implements IOrder.Route
        Get
            Return msRoute
        End Get
        Set(ByVal Value As String)
            ' Same rule as OrderNumber: Nothing becomes "".
            If Value Is Nothing = False Then
                msRoute = Value
            Else
                msRoute = ""
            End If
        End Set
    End Property

    Private Property IOrder_QuantityFilled() As Single Implements IOrder.QuantityFilled
        Get
            Return mfQuantityFilled
        End Get
        Set(ByVal Value As Single)
            mfQuantityFilled = Value
        End Set
    End Property

    Private Property IOrder_QuantityFilledLast() As Single Implements IOrder.QuantityFilledLast
        Get
            Return mfQuantityFilledLast
        End Get
        Set(ByVal Value As Single)
            mfQuantityFilledLast = Value
        End Set
    End Property


    Private Property IOrder_QuantityRemaining() As Single Implements IOrder.QuantityRemaining
        Get
            Return mfQuantityRemaining
        End Get
        Set(ByVal Value As Single)
            mfQuantityRemaining = Value
        End Set
    End Property

    Private Property IOrder_QuantityInPosition() As Single Implements IOrder.QuantityInPosition
        Get
            Return mfQuantityInPosition
        End Get
        Set(ByVal Value As Single)
            mfQuantityInPosition = Value
        End Set
    End Property

    Private Property IOrder_LimitPrice() As Double Implements IOrder.LimitPrice
        Get
            Return mdLimitPrice
        End Get
        Set(ByVal Value As Double)
            mdLimitPrice = Value
        End Set
    End Property

    Private Property IOrder_StopPrice() As Double Implements IOrder.StopPrice
        Get
            Return mdStopPrice
        End Get
        Set(ByVal Value As Double)
            mdStopPrice = Value
        End Set
    End Property

    Private Property IOrder_StopLossType() As Boolean Implements IOrder.StopLossType
        Get
            Return mbStopLossType
        End Get
        Set(ByVal Value As Boolean)
            mbStopLossType = Value
        End Set
    End Property

    Private Property IOrder_OrderAtTime() As Date Implements IOrder.OrderAtTime
        Get
            Return mdOrderAtTime
        End Get
        Set(ByVal Value As Date)
            ' Unlike the other date setters, OrderAtTime stores the value without
            ' CDBUtils.CleanDate.
            mdOrderAtTime = Value
        End Set
    End Property


    Private Property IOrder_TimeInForce() As IOrder.enuTimeInForce Implements IOrder.TimeInForce
        Get
            Return mnTimeInForce
        End Get
        Set(ByVal Value As IOrder.enuTimeInForce)
            mnTimeInForce = Value
        End Set
    End Property

    Private Property IOrder_Token() As String Implements IOrder.Token
        Get
            Return msToken
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes "", so Token reads back as an empty string rather than Nothing.
            If Value Is Nothing = False Then
                msToken = Value
            Else
                msToken = ""
            End If
        End Set
    End Property

    Private Property IOrder_Message() As String Implements IOrder.Message
        Get
            Return msMessage
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes "", the same as OrderNumber, Route and Token.
            If Value Is Nothing = False Then
                msMessage = Value
            Else
                msMessage = ""
            End If
        End Set
    End Property

    Private Property IOrder_Submitted() As Boolean Implements IOrder.Submitted
        Get
            Return mbSubmitted
        End Get
        Set(ByVal Value As Boolean)
            ' Stored as given; ToBinary writes it as the last order field, and CompareTo compares
            ' it just before the underlyer fields.
            mbSubmitted = Value
        End Set
    End Property

End Class
