' Upgrades the stored trade plan template through three successive binary layouts, 2010 PR3I, PR3K
' and PR3L, each step reading the blob in the previous layout and writing it in the next. Each
' UpdateTemplate routine opens TemplateData, parses the header and then the long and short plans
' through a FromBinary chain (plan, steps, conditions, orders), serializes them through the next
' ToBinary chain, writes the bytes back into the same field and stamps the new version string. The
' stream carries no field tags, so every reader must consume exactly what its writer emitted, in
' the same order; values a layout no longer keeps are still read and discarded to stay aligned.
' The steps have to run in version order, because each reader expects what the previous writer
' produced.
Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTBrokerageUtility70
Imports dao
Imports System
Imports System.IO

Partial Module modDBUpdates


    'This method restores the trading order details from the binary stream
    Public Sub OrderDetailsFromBinary2010PR3H(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)
        ' Reads one order in the PR3H layout. The sequence of reads is the layout itself, so
        ' moving, adding or removing any read shifts every later field. Compared with the PR3I
        ' reader, this layout carries four extra values in mid-record and has no option block
        ' after the prices.
        oTradePlanOrder.OrderClass = CType(oBin.ReadInt16, IOrder.enuOrderClass)
        oTradePlanOrder.LegID = oBin.ReadInt32
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        ' The three strings are read with ReadString, which expects the 7-bit-encoded length
        ' prefix that BinaryWriter.Write(String) emits.
        oTradePlanOrder.OrderRoute = oBin.ReadString
        oTradePlanOrder.OrderToken = oBin.ReadString
        oTradePlanOrder.OrderNumber = oBin.ReadString
        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        Dim vStopPrice As Double
        ' The stop price has no property to land in; it is read only to move the reader past its 8
        ' bytes.
        vStopPrice = oBin.ReadDouble
        ' OLE Automation dates are stored as doubles; Date.FromOADate throws ArgumentException if
        ' the stored double is outside the range it accepts.
        oTradePlanOrder.TriggerTime = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedStopPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        oTradePlanOrder.LimitOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.LimitOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        Dim vSymbolType As Short
        ' Symbol type, an unnamed Int16 and option type are read and dropped: 2 + 2 + 4 = 8 bytes,
        ' which together with the 8-byte stop price above make 16 bytes that the PR3I layout no
        ' longer has.
        vSymbolType = oBin.ReadInt16
        oBin.ReadInt16()
        Dim vOptionType As IOption.enuOptionType
        vOptionType = CType(oBin.ReadInt32, IOption.enuOptionType)
        oTradePlanOrder.TriggerAtTime = oBin.ReadBoolean
        oTradePlanOrder.AllorNone = CBool(oBin.ReadBoolean)
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.ExecutedPrice = CDbl(oBin.ReadDouble)
        ' CompareMethod.Text makes the route match case-insensitive. The remap runs after every
        ' read, so it cannot disturb the stream position.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the template of a "2010 PR3H" file in the 2010 PR3I layout; the two Int16 values and the name in front of the plans are kept.
    ''' </summary>
    Private Sub UpdateTemplate2010PR3I(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByVal sTemplateName As String, ByRef sVersion As String)
        Dim sSQL As String
        Dim rs As dao.Recordset
        Dim oReader As BinaryReader
        Dim oTradePlanTemplate As ITradePlanTemplate
        Dim oMemStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim nFirst As Short
        Dim nSecond As Short

        ' Set before any work and passed back ByRef, so the caller gets the target version string;
        ' SetVersionNumber stores the same string at the end.
        sVersion = "2010 PR3I"

        sSQL = "Select [TradePlanData] From [TemplateData]"
        ' A dynaset is opened because the record is later edited in place. Only the first record
        ' is ever read or rewritten.
        rs = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        ' On an empty table nothing is rewritten, but the version is still stamped below.
        If rs.EOF = False Then

            ' The code allows for ReadBinaryData returning Nothing; in that case the record is
            ' left as it is.
            oReader = CDBUtils.ReadBinaryData(rs.Fields("TradePlanData"))

            If oReader Is Nothing = False Then

                ' A new template and new plans are built, so any plan property this layout does
                ' not read keeps the value a freshly created object starts with.
                oTradePlanTemplate = New CTradePlanTemplate
                oTradePlanTemplate.LongPlan = New CTradePlan
                oTradePlanTemplate.ShortPlan = New CTradePlan

                ' The two leading Int16 values are not interpreted; they are copied through
                ' unchanged into the new blob.
                nFirst = oReader.ReadInt16
                nSecond = oReader.ReadInt16
                oTradePlanTemplate.TemplateName = oReader.ReadString
                ' A template belongs to no account or symbol, so the identity fields are blank or
                ' invalid. The long plan is read before the short plan, and the writes below
                ' follow the same order.
                TradePlanFromBinary2010PR3I("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplate.LongPlan)
                TradePlanFromBinary2010PR3I("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplate.ShortPlan)
                ' The reader is finished once both plans are parsed. The new bytes go into a
                ' separate memory stream instead of overwriting the one being read.
                oReader.Close()

                oMemStream = New MemoryStream
                oWriter = New BinaryWriter(oMemStream)

                ' The header is written back exactly as it was read, so the only change in this
                ' step is the plan layout.
                oWriter.Write(nFirst)
                oWriter.Write(nSecond)
                oWriter.Write(oTradePlanTemplate.TemplateName)
                ' TradePlanToBinary2010PR3I puts a TemplateTarget Int16 ahead of the base string,
                ' which TradePlanFromBinary2010PR3K expects in the next step.
                TradePlanToBinary2010PR3I(oTradePlanTemplate.LongPlan, oWriter)
                TradePlanToBinary2010PR3I(oTradePlanTemplate.ShortPlan, oWriter)

                ' DAO requires Edit before a field of the current record changes and Update to
                ' commit it. Without Update the new bytes are discarded when the recordset closes.
                rs.Edit()
                CDBUtils.AppendBinaryData(oMemStream, rs.Fields("TradePlanData"))
                rs.Update()

                ' Closing the BinaryWriter also closes the memory stream it wraps, so it must come
                ' after the bytes have been appended to the field.
                oWriter.Close()

            End If

        End If

        rs.Close()

        ' The version is stamped even when no template record was found or its data could not be
        ' read.
        SetVersionNumber(oDatabase, sVersion)

    End Sub

    ''' <summary>
    ''' Rebuilds a plan from the PR3I layout. Identity fields come from the caller; everything else
    ''' comes from the reader in stored order.
    ''' </summary>
    ''' <summary>
    ''' Stores the version the file has been brought to in its single Version row.
    ''' </summary>
    Private Sub SetVersionNumber(ByVal oDatabase As dao.Database, ByVal sVersion As String)
        Dim oQueryDef As dao.QueryDef

        ' The statement has no WHERE clause, so it sets Number on every row of the Version table.
        ' The value goes through a declared Text(32) parameter instead of being pasted into the
        ' SQL text.
        oQueryDef = oDatabase.CreateQueryDef("", "PARAMETERS pNumber Text ( 32 ); Update [Version] Set [Number] = pNumber")
        oQueryDef.Parameters("pNumber").Value = sVersion
        oQueryDef.Execute()
        oQueryDef.Close()
    End Sub

    Friend Sub TradePlanFromBinary2010PR3I(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oOTUtility As VTBase70.IOTUtility, ByVal oReader As BinaryReader, ByRef oTradePlan As VTBase70.ITradePlan)
        ' Identity fields come from the arguments, not the stream; the PR3I plan record stores
        ' none of them.
        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        ' The PR3I plan record starts directly with the base string and has no TemplateTarget; a
        ' new plan keeps its default target here.
        oTradePlan.TradePlanBase = oReader.ReadString
        ' The boolean in this slot is read only to keep the reader aligned; no property receives
        ' it.
        oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        Dim nNumSteps As Integer
        ' With a step count of zero or less the loop body never runs and the plan has no steps.
        nNumSteps = oReader.ReadInt32
        Dim nStep As Integer
        For nStep = 0 To nNumSteps - 1
            Dim oTradeStep As ITradeStep
            oTradeStep = New CTradeStep
            ' Steps are appended in stored order, so the stored CurrentStep and PreviousStep
            ' values still point at the same positions.
            TradeStepFromBinary2010PR3I(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next nStep
    End Sub

    'This method writes the trade plan to binary stream
    Friend Sub TradePlanToBinary2010PR3I(ByRef oTradePlan As ITradePlan, ByVal bAppendData As Boolean, ByVal oField As Field)
        ' Serializes into memory. When bAppendData is False, the bytes are built and then thrown
        ' away with the stream.
        Dim oStream As New System.IO.MemoryStream
        Dim oBin As New BinaryWriter(oStream)
        TradePlanToBinary2010PR3I(oTradePlan, oBin)
        If bAppendData Then
            CDBUtils.AppendBinaryData(oStream, oField)
        End If
        ' Closed only after the append, because closing the writer also closes the memory stream.
        oBin.Close()
    End Sub

    ''' <summary>
    ''' Writes the plan in the layout TradePlanFromBinary2010PR3K reads.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3I(ByRef oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)
        ' TemplateTarget goes first in the PR3I-written layout, written as Int16 so the next
        ' reader can take it with ReadInt16.
        oWriter.Write(CShort(oTradePlan.TemplateTarget))
        ' BinaryWriter.Write(String) throws on Nothing, so a missing base is written as an empty
        ' string, which reads back as "".
        oWriter.Write(If(oTradePlan.TradePlanBase, String.Empty))
        ' Placeholder for the boolean slot that the plan readers read and discard.
        oWriter.Write(False)
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        ' The reader loops exactly NumSteps times, so NumSteps must equal the number of items that
        ' Steps enumerates below.
        oWriter.Write(oTradePlan.NumSteps)
        For Each oTradeStep As ITradeStep In oTradePlan.Steps
            TradeStepToBinary2010PR3I(oTradeStep, oWriter)
        Next
    End Sub

    'This method restores the trade step from the binary stream
    Private Sub TradeStepFromBinary2010PR3I(ByVal oReader As BinaryReader, ByVal oOTUtility As VTBase70.IOTUtility, ByRef oTradeStep As ITradeStep)
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        ' Step dates use the same OADate doubles as the plan dates; a Date.MinValue written by
        ' ToOADate comes back as the OLE Automation zero date, not as Date.MinValue.
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        Dim nNumConditions As Integer
        ' Each condition is fully read before the next one begins, because a condition's size
        ' depends on its type and stop data.
        nNumConditions = oReader.ReadInt32
        Dim nCondition As Integer
        For nCondition = 0 To nNumConditions - 1
            Dim oTradeCondition As ITradeCondition
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2010PR3I(oReader, oOTUtility, oTradeCondition)
            oTradeStep.AddCondition(oTradeCondition)
        Next nCondition
    End Sub

    'This method writes the trade step to the binary stream
    Private Sub TradeStepToBinary2010PR3I(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        ' The count comes from WrittenConditionCount, while the loop below skips conditions whose
        ' ConditionType is 0. The reader consumes exactly the written count, so the two must agree
        ' or every later field misaligns.
        oWriter.Write(WrittenConditionCount(oTradeStep))
        Dim oTradeCondition As ITradeCondition
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> 0 Then
                ' The condition bytes come from TradeConditionToBinary2010PR3H, so they have to
                ' match what TradeConditionFromBinary2010PR3K reads in the next step.
                TradeConditionToBinary2010PR3H(oTradeCondition, oWriter)
            End If
        Next oTradeCondition
    End Sub

    'This method restores the trade condition from the binary stream
    Private Sub TradeConditionFromBinary2010PR3I(ByVal oReader As BinaryReader, ByVal oOTUtility As VTBase70.IOTUtility, ByRef oTradeCondition As ITradeCondition)
        Dim oSDKCollection As SortedList
        ' The stops catalogue is looked up by stored stop name; the value found under that name is
        ' what CreateStop receives.
        oSDKCollection = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)
        oTradeCondition.ConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
        oTradeCondition.VirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)
        Dim vConstruct As Integer
        ' The construct value is read only to advance the reader by 4 bytes; nothing keeps it.
        vConstruct = oReader.ReadInt32
        ' Orders are present in the stream only for Order or Both conditions. For the other types
        ' the next bytes belong to the stop block or the common tail.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) Then
            Dim nNumOrders As Integer
            nNumOrders = oReader.ReadInt32
            Dim nOrder As Integer
            For nOrder = 0 To nNumOrders - 1
                Dim oTradeOrder As ITradePlanOrder
                oTradeOrder = New CTradePlanOrder
                OrderDetailsFromBinary2010PR3I(oReader, oTradeOrder)
                oTradeCondition.Orders.Add(oTradeOrder)
            Next
        End If
        Dim sName As String
        Dim nNameCount As Integer
        ' The stop block exists only when the condition is Virtual or Both and its virtual type is
        ' Stop; the writer uses the same test.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) AndAlso (oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            Dim nCount As Integer
            Dim nPar As Integer
            Dim nParNo As Integer
            Dim sParName As String
            Dim nParValue As Single
            ' Names here use a one-byte length followed by that many characters, not ReadString's
            ' 7-bit prefix: a 3-character name is stored as byte 3 followed by its 3 characters,
            ' so names are limited to 255 characters.
            nNameCount = oReader.ReadByte
            sName = New String(oReader.ReadChars(nNameCount))
            nParNo = oReader.ReadInt32
            ' A name that is not in the catalogue leaves no stop, which sends control to the
            ' branch below.
            If oSDKCollection.ContainsKey(sName) Then
                oTradeCondition.Stop = oOTUtility.CreateStop(CType(oSDKCollection(sName), String))
            Else
                oTradeCondition.Stop = Nothing
            End If
            If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then
                For nPar = 0 To nParNo - 1
                    nCount = oReader.ReadByte
                    sParName = New String(oReader.ReadChars(nCount))
                    nParValue = CSng(oReader.ReadSingle)
                    ' Values are matched by position and by name, case-insensitively. If stored
                    ' parameter 0 is named differently from the stop's parameter 0, that value is
                    ' dropped and the stop keeps its own value.
                    If StrComp(sParName, oTradeCondition.Stop.ParameterName(nPar), CompareMethod.Text) = 0 Then
                        oTradeCondition.Stop.ParameterValue(nPar) = nParValue
                    End If
                Next nPar
                ' The three trailing settings follow the parameter list: Int32 entry calc option,
                ' boolean close-price flag and Int16 unit.
                oTradeCondition.Stop.EntryCalcOption = CType(oReader.ReadInt32, INSStops.enuEntryCalcOptions)
                oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                oTradeCondition.Stop.Unit = CType(oReader.ReadInt16, enuPriceUnit)
            Else
                ' Without a usable stop, the virtual part is removed: Both becomes Order, so its
                ' orders survive, and a pure Virtual condition becomes Undefined.
                oTradeCondition.Stop = Nothing
                If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                End If
                Dim vEntryCalcOption As Integer
                Dim vUseClosePrice As Boolean
                Dim vPriceUnit As Short
                ' The stop data is still consumed so the tail stays aligned. For example, two
                ' parameters named with 4 characters each take 2 × (1 + 4 + 4) = 18 bytes, plus 4
                ' + 1 + 2 = 7 trailing bytes.
                For nPar = 0 To nParNo - 1
                    nCount = oReader.ReadByte
                    sParName = New String(oReader.ReadChars(nCount))
                    nParValue = CSng(oReader.ReadSingle)
                Next nPar
                vEntryCalcOption = oReader.ReadInt32
                vUseClosePrice = oReader.ReadBoolean
                vPriceUnit = oReader.ReadInt16
            End If
        End If
        ' The common tail follows for every condition type, after any orders and stop block.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        ' VBARule uses ReadString, unlike the stop names above.
        oTradeCondition.VBARule = oReader.ReadString
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean
    End Sub

    'This method restores the trading order details from the binary stream
    Public Sub OrderDetailsFromBinary2010PR3I(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)
        ' Same fields as the PR3H order up to ExecutedPrice, minus the 16 dropped bytes, followed
        ' by an option block for Call and Put orders only.
        oTradePlanOrder.OrderClass = CType(oBin.ReadInt16, IOrder.enuOrderClass)
        oTradePlanOrder.LegID = oBin.ReadInt32
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = oBin.ReadString
        oTradePlanOrder.OrderToken = oBin.ReadString
        oTradePlanOrder.OrderNumber = oBin.ReadString
        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        oTradePlanOrder.TriggerTime = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedStopPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        oTradePlanOrder.LimitOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.LimitOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        oTradePlanOrder.TriggerAtTime = oBin.ReadBoolean
        oTradePlanOrder.AllorNone = CBool(oBin.ReadBoolean)
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.ExecutedPrice = CDbl(oBin.ReadDouble)
        If (oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuPut) Then
            ' Roll and expiration are kept; the third Int32 is only skipped.
            oTradePlanOrder.OptionRoll = oBin.ReadInt32
            oTradePlanOrder.OptionExpiration = oBin.ReadInt32
            oBin.ReadInt32()       'previously option type which is reset
            ' A contract is stored only for submitted orders, and COption.FromBinary reads its own
            ' layout from the same reader.
            If oTradePlanOrder.OrderSubmitted Then
                oTradePlanOrder.OptionContract = New COption
                oTradePlanOrder.OptionContract.FromBinary(oBin)
            End If
        End If
        ' The route remap runs after every read, the same as in the PR3H reader.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the template of a "2010 PR3I" file in the 2010 PR3K layout; the two Int16 values and the name in front of the plans are kept.
    ''' </summary>
    Private Sub UpdateTemplate2010PR3K(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByVal sTemplateName As String, ByRef sVersion As String)
        Dim sSQL As String
        Dim rs As dao.Recordset
        Dim oReader As BinaryReader
        Dim oTradePlanTemplate As ITradePlanTemplate
        Dim oMemStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim nFirst As Short
        Dim nSecond As Short

        ' Same procedure as the PR3I step, but it reads with the PR3K chain and writes with the
        ' PR3K writers.
        sVersion = "2010 PR3K"

        sSQL = "Select [TradePlanData] From [TemplateData]"
        rs = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        If rs.EOF = False Then

            oReader = CDBUtils.ReadBinaryData(rs.Fields("TradePlanData"))

            If oReader Is Nothing = False Then

                oTradePlanTemplate = New CTradePlanTemplate
                oTradePlanTemplate.LongPlan = New CTradePlan
                oTradePlanTemplate.ShortPlan = New CTradePlan

                ' The two header Int16 values are again copied through unchanged.
                nFirst = oReader.ReadInt16
                nSecond = oReader.ReadInt16
                oTradePlanTemplate.TemplateName = oReader.ReadString
                ' These readers expect TemplateTarget ahead of the base string, which is what the
                ' PR3I plan writer produced.
                TradePlanFromBinary2010PR3K("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplate.LongPlan)
                TradePlanFromBinary2010PR3K("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplate.ShortPlan)
                oReader.Close()

                oMemStream = New MemoryStream
                oWriter = New BinaryWriter(oMemStream)

                oWriter.Write(nFirst)
                oWriter.Write(nSecond)
                oWriter.Write(oTradePlanTemplate.TemplateName)
                ' The PR3K plan writer adds an OptionsClass Int16 after the target, which
                ' TradePlanFromBinary2010PR3L expects.
                TradePlanToBinary2010PR3K(oTradePlanTemplate.LongPlan, oWriter)
                TradePlanToBinary2010PR3K(oTradePlanTemplate.ShortPlan, oWriter)

                ' Edit and Update bracket the field change, as in the earlier step.
                rs.Edit()
                CDBUtils.AppendBinaryData(oMemStream, rs.Fields("TradePlanData"))
                rs.Update()

                ' Closed after the append so the memory stream is still open while it is being
                ' copied.
                oWriter.Close()

            End If

        End If

        rs.Close()

        ' Stamped even when there was no template data to convert.
        SetVersionNumber(oDatabase, sVersion)

    End Sub

    Friend Sub TradePlanFromBinary2010PR3K(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oOTUtility As VTBase70.IOTUtility, ByVal oReader As BinaryReader, ByRef oTradePlan As VTBase70.ITradePlan)
        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        ' The PR3K plan record begins with the target as an Int16, followed by the base string; it
        ' has no options class yet.
        oTradePlan.TemplateTarget = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
        oTradePlan.TradePlanBase = oReader.ReadString
        ' The discarded boolean slot, the same as in the PR3I record.
        oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        Dim nNumSteps As Integer
        ' A count of zero or less leaves the plan without steps.
        nNumSteps = oReader.ReadInt32
        Dim nStep As Integer
        For nStep = 0 To nNumSteps - 1
            Dim oTradeStep As ITradeStep
            oTradeStep = New CTradeStep
            ' Steps are read with the PR3K step reader, whose conditions use the PR3K order
            ' reader.
            TradeStepFromBinary2010PR3K(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next nStep
    End Sub

    'This method writes the trade plan to binary stream
    Friend Sub TradePlanToBinary2010PR3K(ByRef oTradePlan As ITradePlan, ByVal bAppendData As Boolean, ByVal oField As Field)
        ' Same wrapper as the PR3I version: when bAppendData is False nothing is stored.
        Dim oStream As New System.IO.MemoryStream
        Dim oBin As New BinaryWriter(oStream)
        TradePlanToBinary2010PR3K(oTradePlan, oBin)
        If bAppendData Then
            CDBUtils.AppendBinaryData(oStream, oField)
        End If
        ' Closing here also closes the memory stream.
        oBin.Close()
    End Sub

    ''' <summary>
    ''' Writes the plan in the layout TradePlanFromBinary2010PR3L reads.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3K(ByRef oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)
        oWriter.Write(CShort(oTradePlan.TemplateTarget))
        ' New in this layout: after the 2-byte target comes a 2-byte options class, so the base
        ' string now starts 4 bytes into the plan record.
        oWriter.Write(CShort(oTradePlan.OptionsClass))
        oWriter.Write(If(oTradePlan.TradePlanBase, String.Empty))
        ' Placeholder for the boolean slot that TradePlanFromBinary2010PR3L reads and discards.
        oWriter.Write(False)
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        ' Must equal the number of items in Steps, because the reader trusts the count.
        oWriter.Write(oTradePlan.NumSteps)
        For Each oTradeStep As ITradeStep In oTradePlan.Steps
            TradeStepToBinary2010PR3K(oTradeStep, oWriter)
        Next
    End Sub

    'This method restores the trade step from the binary stream
    Private Sub TradeStepFromBinary2010PR3K(ByVal oReader As BinaryReader, ByVal oOTUtility As VTBase70.IOTUtility, ByRef oTradeStep As ITradeStep)
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        Dim nNumConditions As Integer
        ' The condition count decides how many condition records the loop consumes.
        nNumConditions = oReader.ReadInt32
        Dim nCondition As Integer
        For nCondition = 0 To nNumConditions - 1
            Dim oTradeCondition As ITradeCondition
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2010PR3K(oReader, oOTUtility, oTradeCondition)
            oTradeStep.AddCondition(oTradeCondition)
        Next nCondition
    End Sub

    'This method writes the trade step to the binary stream
    Private Sub TradeStepToBinary2010PR3K(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        ' As in the PR3I writer, WrittenConditionCount must match the number of conditions the
        ' loop actually writes.
        oWriter.Write(WrittenConditionCount(oTradeStep))
        Dim oTradeCondition As ITradeCondition
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> 0 Then
                ' Conditions whose ConditionType is 0 are not written at all.
                TradeConditionToBinary2010PR3K(oTradeCondition, oWriter)
            End If
        Next oTradeCondition
    End Sub

    'This method restores the trade condition from the binary stream
    Private Sub TradeConditionFromBinary2010PR3K(ByVal oReader As BinaryReader, ByVal oOTUtility As VTBase70.IOTUtility, ByRef oTradeCondition As ITradeCondition)
        Dim oSDKCollection As SortedList
        ' The catalogue is fetched again for every condition read.
        oSDKCollection = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)
        oTradeCondition.ConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
        oTradeCondition.VirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)
        Dim vConstruct As Integer
        ' The construct slot is read and dropped; the PR3K writer fills it with 0.
        vConstruct = oReader.ReadInt32
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) Then
            Dim nNumOrders As Integer
            nNumOrders = oReader.ReadInt32
            Dim nOrder As Integer
            For nOrder = 0 To nNumOrders - 1
                Dim oTradeOrder As ITradePlanOrder
                oTradeOrder = New CTradePlanOrder
                ' Orders go through the PR3K order reader, which fills option defaults that the
                ' PR3I-written record lacks.
                OrderDetailsFromBinary2010PR3K(oReader, oTradeOrder)
                oTradeCondition.Orders.Add(oTradeOrder)
            Next
        End If
        Dim sName As String
        Dim nNameCount As Integer
        ' Stop block test, the same as the writer's.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) AndAlso (oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            Dim nCount As Integer
            Dim nPar As Integer
            Dim nParNo As Integer
            Dim sParName As String
            Dim nParValue As Single
            nNameCount = oReader.ReadByte
            ' One-byte length followed by characters, so a stored name longer than 255 characters
            ' cannot occur.
            sName = New String(oReader.ReadChars(nNameCount))
            nParNo = oReader.ReadInt32
            ' A name missing from the catalogue ends with no stop.
            If oSDKCollection.ContainsKey(sName) Then
                oTradeCondition.Stop = oOTUtility.CreateStop(CType(oSDKCollection(sName), String))
            Else
                oTradeCondition.Stop = Nothing
            End If
            If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then
                For nPar = 0 To nParNo - 1
                    nCount = oReader.ReadByte
                    sParName = New String(oReader.ReadChars(nCount))
                    nParValue = CSng(oReader.ReadSingle)
                    ' Position and case-insensitive name must both match for a stored value to be
                    ' applied.
                    If StrComp(sParName, oTradeCondition.Stop.ParameterName(nPar), CompareMethod.Text) = 0 Then
                        oTradeCondition.Stop.ParameterValue(nPar) = nParValue
                    End If
                Next nPar
                ' Trailing stop settings, read in the same order as in the PR3I condition reader.
                oTradeCondition.Stop.EntryCalcOption = CType(oReader.ReadInt32, INSStops.enuEntryCalcOptions)
                oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                oTradeCondition.Stop.Unit = CType(oReader.ReadInt16, enuPriceUnit)
            Else
                oTradeCondition.Stop = Nothing
                ' Both falls back to Order and a pure Virtual condition to Undefined, so the later
                ' writers treat it by its reduced type.
                If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                End If
                Dim vEntryCalcOption As Integer
                Dim vUseClosePrice As Boolean
                Dim vPriceUnit As Short
                ' Parameters and trailing settings are read and dropped only to keep the reader
                ' aligned.
                For nPar = 0 To nParNo - 1
                    nCount = oReader.ReadByte
                    sParName = New String(oReader.ReadChars(nCount))
                    nParValue = CSng(oReader.ReadSingle)
                Next nPar
                vEntryCalcOption = oReader.ReadInt32
                vUseClosePrice = oReader.ReadBoolean
                vPriceUnit = oReader.ReadInt16
            End If
        End If
        ' Common tail, present for every condition.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        oTradeCondition.VBARule = oReader.ReadString
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean
    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2010PR3L reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary2010PR3K(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        ' The stop information is taken from the condition once, before any field is written.
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))
        ' A 4-byte Int32 zero fills the slot that the readers load into vConstruct and discard.
        oWriter.Write(0)

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' The reader loops over exactly this count, so it must equal the number of orders
            ' enumerated below.
            oWriter.Write(oTradeCondition.Orders.Count)
            For Each oOrder As ITradePlanOrder In oTradeCondition.Orders
                OrderDetailsToBinary2010PR3K(oWriter, oOrder)
            Next
        End If

        ' Same predicate as the reader's stop test. Whatever StopInfoToBinary writes must be the
        ' name, parameter list and trailing settings in the layout the readers consume.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
            StopInfoToBinary(oWriter, tStopInfo, True)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' A Nothing rule is written as an empty string, because Write(String) throws on Nothing.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
        oWriter.Write(oTradeCondition.StopAlwaysActive)
        oWriter.Write(oTradeCondition.SimBasedTesting)
    End Sub

    ''' <summary>
    ''' Writes an order in the layout OrderDetailsFromBinary2010PR3L reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub OrderDetailsToBinary2010PR3K(ByVal oWriter As BinaryWriter, ByVal oTradePlanOrder As ITradePlanOrder)
        ' Fields are written in the same order the order readers consume them, each converted to
        ' the width the reader expects: Int16 for enums, Int32, Single or Double for the rest.
        oWriter.Write(CShort(oTradePlanOrder.OrderClass))
        oWriter.Write(CInt(oTradePlanOrder.LegID))
        oWriter.Write(CBool(oTradePlanOrder.OrderSubmitted))
        oWriter.Write(CBool(oTradePlanOrder.OrderFilled))
        oWriter.Write(CBool(oTradePlanOrder.OrderError))
        ' Route, token and number fall back to empty strings because Write(String) rejects
        ' Nothing.
        oWriter.Write(If(oTradePlanOrder.OrderRoute, String.Empty))
        oWriter.Write(If(oTradePlanOrder.OrderToken, String.Empty))
        oWriter.Write(If(oTradePlanOrder.OrderNumber, String.Empty))
        oWriter.Write(CShort(oTradePlanOrder.OrderEvent))
        oWriter.Write(CShort(oTradePlanOrder.OrderAction))
        oWriter.Write(CShort(oTradePlanOrder.OrderType))
        oWriter.Write(CShort(oTradePlanOrder.OrderTIF))
        oWriter.Write(CInt(oTradePlanOrder.ATRPeriods))
        oWriter.Write(CInt(oTradePlanOrder.TimeLimit))
        oWriter.Write(CSng(oTradePlanOrder.Quantity))
        oWriter.Write(CSng(oTradePlanOrder.QuantityPercent))
        oWriter.Write(CDbl(oTradePlanOrder.LimitOffset))
        oWriter.Write(CDbl(oTradePlanOrder.StopOffset))
        ' Dates are written as OADate doubles, the form the readers turn back with FromOADate.
        oWriter.Write(oTradePlanOrder.TriggerTime.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedStopPrice))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetUnit))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetUnit))
        oWriter.Write(CBool(oTradePlanOrder.TriggerAtTime))
        oWriter.Write(CBool(oTradePlanOrder.AllorNone))
        oWriter.Write(oTradePlanOrder.DateSubmitted.ToOADate)
        oWriter.Write(oTradePlanOrder.DateExecuted.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedPrice))
        oWriter.Write(CDbl(oTradePlanOrder.ExecutedPrice))
        ' The option block is written only for Call and Put, matching the reader's condition.
        If (oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuCall) Or (oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuPut) Then
            oWriter.Write(CInt(oTradePlanOrder.OptionRoll))
            oWriter.Write(CInt(oTradePlanOrder.OptionExpiration))
            ' The new fields ITM (1 byte), offset (2 bytes) and offset amount (4 bytes) make this
            ' block 7 bytes longer than the 12-byte block the PR3I-written record had.
            oWriter.Write(CBool(oTradePlanOrder.OptionITM))
            oWriter.Write(CShort(oTradePlanOrder.OptionOffset))
            oWriter.Write(CSng(oTradePlanOrder.OptionOffsetAmount))
            If oTradePlanOrder.OrderSubmitted Then
                ' A submitted option order always gets contract bytes, because the reader calls
                ' FromBinary whenever OrderSubmitted is True; an empty COption is created when
                ' none is set.
                If oTradePlanOrder.OptionContract Is Nothing Then oTradePlanOrder.OptionContract = New COption
                oTradePlanOrder.OptionContract.ToBinary(oWriter)
            End If
        End If
    End Sub

    'This method restores the trading order details from the binary stream
    Public Sub OrderDetailsFromBinary2010PR3K(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)
        ' Reads orders in the layout the PR3I writers produced: no ITM, offset or offset amount in
        ' the option block.
        oTradePlanOrder.OrderClass = CType(oBin.ReadInt16, IOrder.enuOrderClass)
        oTradePlanOrder.LegID = oBin.ReadInt32
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = oBin.ReadString
        oTradePlanOrder.OrderToken = oBin.ReadString
        oTradePlanOrder.OrderNumber = oBin.ReadString
        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        oTradePlanOrder.TriggerTime = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedStopPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        oTradePlanOrder.LimitOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.LimitOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        oTradePlanOrder.TriggerAtTime = oBin.ReadBoolean
        oTradePlanOrder.AllorNone = CBool(oBin.ReadBoolean)
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = CDbl(oBin.ReadDouble)
        oTradePlanOrder.ExecutedPrice = CDbl(oBin.ReadDouble)
        ' The option block is present only for Call and Put orders.
        If (oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuPut) Then
            oTradePlanOrder.OptionRoll = oBin.ReadInt32
            oTradePlanOrder.OptionExpiration = oBin.ReadInt32
            oBin.ReadInt32()       'previously option type which is reset
            ' The record holds no ITM, offset or offset amount, so they are set to fixed values
            ' (True, strike, 1) that the PR3K writer then stores as real fields.
            oTradePlanOrder.OptionITM = True
            oTradePlanOrder.OptionOffset = IOptionable.enuMoneyOffset.enuStrike
            oTradePlanOrder.OptionOffsetAmount = 1
            ' The contract bytes exist only for submitted orders, the same rule the writer
            ' follows.
            If oTradePlanOrder.OrderSubmitted Then
                oTradePlanOrder.OptionContract = New COption
                oTradePlanOrder.OptionContract.FromBinary(oBin)
            End If
        End If
        ' The route remap is applied last, after the stream has been fully read.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the template of a "2010 PR3K" file in the current layout (target, options class, name, copy-long flag, long plan, short plan), which the template loader reads.
    ''' </summary>
    Private Sub UpdateTemplate2010PR3L(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByVal sTemplateName As String, ByRef sVersion As String)
        Dim sSQL As String
        Dim rs As dao.Recordset
        Dim oReader As BinaryReader
        Dim oTradePlanTemplate As ITradePlanTemplate
        Dim oMemStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim nFirst As Short
        Dim nSecond As Short

        ' Last step of the chain; the string stored here is the version this code brings the file
        ' to.
        sVersion = "2010 PR3L"

        sSQL = "Select [TradePlanData] From [TemplateData]"
        rs = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        If rs.EOF = False Then

            oReader = CDBUtils.ReadBinaryData(rs.Fields("TradePlanData"))

            If oReader Is Nothing = False Then

                oTradePlanTemplate = New CTradePlanTemplate
                oTradePlanTemplate.LongPlan = New CTradePlan
                oTradePlanTemplate.ShortPlan = New CTradePlan

                ' Unlike the earlier steps, the two leading Int16 values are read only to reach
                ' the name; the new header replaces them.
                nFirst = oReader.ReadInt16
                nSecond = oReader.ReadInt16
                oTradePlanTemplate.TemplateName = oReader.ReadString
                ' The PR3L readers expect both target and options class ahead of the base string,
                ' as written by the PR3K plan writer.
                TradePlanFromBinary2010PR3L("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplate.LongPlan)
                TradePlanFromBinary2010PR3L("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplate.ShortPlan)
                oReader.Close()

                oMemStream = New MemoryStream
                oWriter = New BinaryWriter(oMemStream)

                ' The plans carry the target and options class from here on; the template takes them
                ' from its long plan, and the short plan is stored, not copied.
                oWriter.Write(CShort(oTradePlanTemplate.LongPlan.TemplateTarget))
                ' For example, an old header of Int16, Int16 and name becomes the long plan's
                ' target (Int16), its options class (Int16), the name and a boolean.
                oWriter.Write(CShort(oTradePlanTemplate.LongPlan.OptionsClass))
                oWriter.Write(oTradePlanTemplate.TemplateName)
                ' A constant False is written, so every converted template carries the same value
                ' in this slot.
                oWriter.Write(False)
                ' The long plan is written first and the short plan second, in the same order they
                ' were read.
                TradePlanToBinary2010PR3L(oTradePlanTemplate.LongPlan, oWriter)
                TradePlanToBinary2010PR3L(oTradePlanTemplate.ShortPlan, oWriter)

                rs.Edit()
                CDBUtils.AppendBinaryData(oMemStream, rs.Fields("TradePlanData"))
                ' Update commits the new bytes; they replace the old data in the same field.
                rs.Update()

                ' Closed only after the copy into the field, because closing the writer closes the
                ' memory stream.
                oWriter.Close()

            End If

        End If

        rs.Close()

        ' After this the stored version reads "2010 PR3L", even when there was no template data.
        SetVersionNumber(oDatabase, sVersion)

    End Sub

    Friend Sub TradePlanFromBinary2010PR3L(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oOTUtility As VTBase70.IOTUtility, ByVal oReader As BinaryReader, ByRef oTradePlan As VTBase70.ITradePlan)
        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        oTradePlan.TemplateTarget = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
        ' The options class follows the target; both are Int16 values written by the PR3K plan
        ' writer.
        oTradePlan.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
        oTradePlan.TradePlanBase = oReader.ReadString
        ' The boolean slot is discarded here too, so LongSide is not restored from this layout.
        oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        Dim nNumSteps As Integer
        ' Zero or a negative count leaves the plan without steps.
        nNumSteps = oReader.ReadInt32
        Dim nStep As Integer
        For nStep = 0 To nNumSteps - 1
            Dim oTradeStep As ITradeStep
            oTradeStep = New CTradeStep
            ' TradeStepFromBinary2010PR3L reads each step and its conditions.
            TradeStepFromBinary2010PR3L(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next nStep
    End Sub

    'This method writes the trade plan to binary stream
    Friend Sub TradePlanToBinary2010PR3L(ByRef oTradePlan As ITradePlan, ByVal bAppendData As Boolean, ByVal oField As Field)
        Dim oStream As New System.IO.MemoryStream
        Dim oBin As New BinaryWriter(oStream)
        ' Builds the blob in memory; bAppendData decides whether it is stored in oField.
        TradePlanToBinary2010PR3L(oTradePlan, oBin)
        If bAppendData Then
            CDBUtils.AppendBinaryData(oStream, oField)
        End If
        ' Closing the writer closes the memory stream as well, so this comes after the append.
        oBin.Close()
    End Sub

    ''' <summary>
    ''' Writes the plan in the layout CTradePlan.FromBinary (the current layout) reads.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3L(ByRef oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)
        ' Header of the current plan layout: target and options class as Int16, then the base
        ' string.
        oWriter.Write(CShort(oTradePlan.TemplateTarget))
        oWriter.Write(CShort(oTradePlan.OptionsClass))
        ' Empty string in place of Nothing, since Write(String) throws on Nothing.
        oWriter.Write(If(oTradePlan.TradePlanBase, String.Empty))
        ' LongSide goes in the slot where the earlier writers put False. The PR3L reader does not
        ' set LongSide, so the value written here is whatever the plan object holds.
        oWriter.Write(oTradePlan.LongSide)
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        ' NumSteps must match the number of items in Steps, because the reader takes its loop
        ' count from this value.
        oWriter.Write(oTradePlan.NumSteps)
        For Each oTradeStep As ITradeStep In oTradePlan.Steps
            ' Each step is written with the PR3L step writer, in enumeration order.
            TradeStepToBinary2010PR3L(oTradeStep, oWriter)
        Next
    End Sub

End Module
