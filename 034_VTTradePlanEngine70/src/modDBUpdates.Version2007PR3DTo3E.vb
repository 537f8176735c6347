' Upgrades the trade plan template stored in a DAO database through successive binary layouts
' named 2007 PR3A, PR3D, PR3E and PR3I. Each UpdateTemplate routine opens the TemplateData
' recordset, reads the template name and its plans from the TradePlanData blob with one layout's
' readers, rebuilds them as CTradePlan objects, writes them back with a writer for the target
' layout, and then stamps the Version table. Readers descend from plan to step to condition to
' order and consume every stored field, discarding retired ones, so the stream stays aligned.
' Writers descend the same way and emit placeholder values wherever a target reader expects a
' slot. Readers and writers agree only by field order, so a change on one side must be mirrored on
' the other.
Imports VTBase70
Imports VTUtility70.modDBUtils
Imports System.IO
Imports VTBrokerageUtility70
Imports VTBrokerageUtility70.CDBUtils
Imports VTBrokerageUtility70.CADODBUtils
Imports VTUtility70
Imports VTUtility70.CVBAUtils
Imports VTBrokerageUtility70.CBinaryUtils
Imports VTUtility70.FileSupport
Imports VTUtility70.CUtils
Partial Friend Module modDBUpdates

    '// //
    '// 2007 PR3A //
    '// //

    Private Sub TradeStepToBinary2007PR3A(oTradeStep As ITradeStep, oWriter As BinaryWriter)
        ' Writes a step in the layout TradeStepFromBinary2007PR3E reads: a Single and a Boolean
        ' that the reader discards, the state flags and dates, then a condition count and the
        ' conditions. The reader loops exactly as many times as the count says, so the count
        ' written here must equal the number of conditions the loop below emits, which leaves out
        ' enuUndefined ones.
        oWriter.Write(CSng(0)) 'was Proportion
        oWriter.Write(False) 'was IsRunning
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        oWriter.Write(WrittenConditionCount(oTradeStep))
        Dim oTradeCondition As ITradeCondition
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
                TradeConditionToBinary2007PR3A(oTradeCondition, oWriter)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads a condition in a layout with no reversing-flag Boolean after VirtualType, one Boolean
    ''' shorter than what TradeConditionFromBinary2007PR3E reads. A stop is rebuilt only when its
    ''' stored name is in the SDK stops collection and the created stop is compiled. Otherwise the
    ''' condition is downgraded, and the stop's bytes are still consumed so that the fields after it
    ''' line up.
    ''' </summary>
    Private Sub TradeConditionFromBinary2007PR3A(oReader As BinaryReader, oOTUtility As IOTUtility, ByRef oTradeCondition As ITradeCondition)
        Dim oSortedList As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)
        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16
        Dim dSingle As Single, nLen As Integer, nNumParameters As Integer, nParameter As Integer, sStopName As String, sParameterName As String
        ' enuOrder and enuBoth carry one order block; a fresh CTradePlanOrder is added first so
        ' that Orders(0) exists for the reader to fill.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            Call OrderDetailsFromBinary2007PR3A(oReader, oTradeCondition.Orders(0))
        End If
        ' The stop block is present for enuVirtual, and for enuBoth only when VirtualType is
        ' enuStop. This test must match the writer's, or every later field is read from the wrong
        ' offset.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            ' The stop name is stored as a one-byte length followed by that many characters, so a
            ' name can hold at most 255 characters.
            nLen = oReader.ReadByte
            sStopName = oReader.ReadChars(nLen)
            nNumParameters = oReader.ReadInt32
            If oSortedList.ContainsKey(sStopName) Then
                oTradeCondition.Stop = oOTUtility.CreateStop(oSortedList.Item(sStopName))
            End If
            If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled = True Then
                For nParameter = 0 To nNumParameters - 1
                    nLen = oReader.ReadByte
                    sParameterName = oReader.ReadChars(nLen)
                    dSingle = oReader.ReadSingle
                    ' Parameters are matched by position and confirmed by name, ignoring case. A
                    ' stored value whose name differs from the stop's parameter at the same index
                    ' is read but not applied, and the stop keeps its own value. For example,
                    ' stored names Length and Factor against stop names Length and Offset apply
                    ' only the first value.
                    If StrComp(sParameterName, oTradeCondition.Stop.ParameterName(nParameter), CompareMethod.Text) = 0 Then
                        oTradeCondition.Stop.ParameterValue(nParameter) = dSingle
                    End If
                Next
                oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                oTradeCondition.Stop.Unit = oReader.ReadInt16
            Else
                ' The stop is dropped and the type falls back: enuBoth keeps its order as
                ' enuOrder, while enuVirtual becomes enuUndefined, which the step writers skip
                ' when the step is written again.
                oTradeCondition.Stop = Nothing
                If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                End If
                ' The remaining stop bytes are read and thrown away. For two stored parameters
                ' that is two length-prefixed names, each with its Single, then the Boolean and
                ' Int16 that the other branch uses as UseClosePrice and Unit.
                For nParameter = 0 To nNumParameters - 1
                    nLen = oReader.ReadByte
                    sParameterName = oReader.ReadChars(nLen)
                    dSingle = oReader.ReadSingle
                Next
                Call oReader.ReadBoolean()
                Call oReader.ReadInt16()
            End If
        End If
        ' The trailing fields are common to every condition type and come in the order
        ' TradeConditionToBinary2007PR3A writes them.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        oTradeCondition.VBARule = oReader.ReadString
    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2007PR3E reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary2007PR3A(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))
        ' Placeholder for the Boolean that TradeConditionFromBinary2007PR3E reads and discards
        ' right after VirtualType.
        oWriter.Write(False)

        ' When Orders is empty, a default CTradePlanOrder is written, because the reader always
        ' expects an order block for enuOrder and enuBoth. Orders after the first are not written.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary5A(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        ' This is the same test as the reader's stop-block condition, so enuBoth with a non-stop
        ' VirtualType writes no stop block.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            StopInfoToBinary(oWriter, tStopInfo, False)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' BinaryWriter.Write(String) throws on Nothing, so a missing rule is stored as an empty
        ' string and comes back as an empty rule rather than Nothing.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
    End Sub

    ''' <summary>
    ''' Reads one order in the 2007 PR3A layout. The retired fields, PriceType as an Int32 and four
    ''' Doubles, are read and discarded to keep the offsets of later fields. Unlike
    ''' OrderDetailsFromBinary2007PR3E, this reader leaves limit direction and unit untouched.
    ''' </summary>
    Public Sub OrderDetailsFromBinary2007PR3A(oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        Call oBin.ReadInt32() 'was PriceType
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        Call oBin.ReadDouble() 'was LimitOffsetRational
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        Call oBin.ReadDouble() 'was StopOffsetRational
        Call oBin.ReadDouble() 'was InferredPrice
        Call oBin.ReadDouble() 'was LastPrice
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble
        'Couple of connector route name changes...
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then oTradePlanOrder.OrderRoute = "Default"
    End Sub
    ''' <summary>
    ''' Converts the stored template from the 2007 PR3D layout, which holds one plan, to the PR3E
    ''' layout, which holds a long plan and a short plan. The stored plan becomes the long plan and
    ''' a Clone of it becomes the short plan. bUpgraded3A tells the plan reader whether a
    ''' TradePlanBase string is present. sVersion is returned to the caller as 2007 PR3E.
    ''' </summary>
    Private Sub UpdateTemplate2007PR3D(oDatabase As dao.Database, oOTUtility As IOTUtility, sTemplateName As String, ByRef sVersion As String, bUpgraded3A As Boolean)
        Dim sSQL As String = "", oRecordset As dao.Recordset, oReader As BinaryReader, oMemory As MemoryStream, oWriter As BinaryWriter, oTradePlanTemplate As ITradePlanTemplate, oTradePlan As ITradePlan
        Const sBLANK As String = ""
        Const nCOMPRESSION As Integer = 0
        sVersion = "2007 PR3E"
        Dim oSortedList As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)
        sSQL = "Select [TradePlanData] From [TemplateData]" 'This is just the one Template we're after...
        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        ' Only the first row is processed. With an empty table or an unreadable blob the data
        ' stays as it was, though the Version table is still updated below.
        If oRecordset.EOF() = False Then
            oReader = CDBUtils.ReadBinaryData(oRecordset.Fields("TradePlanData"))
            If Not (oReader Is Nothing) Then
                oTradePlanTemplate = New CTradePlanTemplate
                oTradePlan = New CTradePlan
                ' The stored name is read only to move the reader past it; it is replaced below by
                ' sTemplateName.
                oTradePlanTemplate.TemplateName = oReader.ReadString()
                ' A template plan gets blank account, symbol, country and exchange, an invalid
                ' symbol type and periodicity, and compression 0, none of which come from the
                ' stream.
                Call TradePlanFromBinary2007PR3D(sBLANK, sBLANK, sBLANK, sBLANK, enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, nCOMPRESSION, oOTUtility, oReader, oTradePlan, bUpgraded3A)
                oReader.Close()
                oTradePlanTemplate.TemplateName = sTemplateName
                oTradePlanTemplate.LongPlan = oTradePlan
                oTradePlanTemplate.ShortPlan = oTradePlan.Clone(oSortedList, oOTUtility)
                oMemory = New MemoryStream
                oWriter = New BinaryWriter(oMemory)
                ' New blob layout: template name, then the long plan, then the short plan, which
                ' is the order UpdateTemplate2007PR3E reads back.
                oWriter.Write(oTradePlanTemplate.TemplateName)
                TradePlanToBinary2007PR3E(oTradePlanTemplate.LongPlan, oWriter)
                TradePlanToBinary2007PR3E(oTradePlanTemplate.ShortPlan, oWriter)
                ' AppendBinaryData receives the stream while it is still open. The writer, whose
                ' Close also closes the MemoryStream, is closed only after Update.
                oRecordset.Edit()
                CDBUtils.AppendBinaryData(oMemory, oRecordset.Fields("TradePlanData"))
                oRecordset.Update()
                oWriter.Close()
            End If
        End If
        oRecordset.Close()
        ' The statement has no WHERE clause, so every row of the Version table gets the new
        ' number.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'" : oDatabase.Execute(sSQL)
    End Sub

    '// //
    '// 2007 PR3E //
    '// //

    Private Sub UpdateTemplate2007PR3E(oDatabase As dao.Database, oOTUtility As IOTUtility, sTemplateName As String, ByRef sVersion As String)
        ' Rewrites a template already in the two-plan PR3E layout. The long and short plans are
        ' read in that order with the PR3E readers and written back with the PR3E writers, which
        ' add a Double after the step dates and StopAlwaysActive after the rule. The version
        ' recorded stays 2007 PR3E.
        Dim sSQL As String = "", oRecordset As dao.Recordset, oReader As BinaryReader, oMemory As MemoryStream, oWriter As BinaryWriter, oTradePlanTemplate As ITradePlanTemplate
        Const sBLANK As String = ""
        Const nCOMPRESSION As Integer = 0
        sVersion = "2007 PR3E"
        sSQL = "Select [TradePlanData] From [TemplateData]" 'This is just the one Template we're after...
        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        If oRecordset.EOF() = False Then
            oReader = CDBUtils.ReadBinaryData(oRecordset.Fields("TradePlanData"))
            If Not (oReader Is Nothing) Then
                oTradePlanTemplate = New CTradePlanTemplate
                oTradePlanTemplate.LongPlan = New CTradePlan
                oTradePlanTemplate.ShortPlan = New CTradePlan
                oTradePlanTemplate.TemplateName = oReader.ReadString()
                ' These two reads must stay in this order, because the long plan precedes the
                ' short plan in the blob.
                Call TradePlanFromBinary2007PR3E(sBLANK, sBLANK, sBLANK, sBLANK, enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, nCOMPRESSION, oOTUtility, oReader, oTradePlanTemplate.LongPlan)
                Call TradePlanFromBinary2007PR3E(sBLANK, sBLANK, sBLANK, sBLANK, enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, nCOMPRESSION, oOTUtility, oReader, oTradePlanTemplate.ShortPlan)
                oReader.Close()
                oMemory = New MemoryStream
                oWriter = New BinaryWriter(oMemory)
                oWriter.Write(oTradePlanTemplate.TemplateName)
                TradePlanToBinary2007PR3E(oTradePlanTemplate.LongPlan, oWriter)
                TradePlanToBinary2007PR3E(oTradePlanTemplate.ShortPlan, oWriter)
                oRecordset.Edit()
                CDBUtils.AppendBinaryData(oMemory, oRecordset.Fields("TradePlanData"))
                oRecordset.Update()
                ' The writer is closed only after Update, since closing it also closes the stream
                ' that AppendBinaryData consumed.
                oWriter.Close()
            End If
        End If
        oRecordset.Close()
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'" : oDatabase.Execute(sSQL)
    End Sub
    ''' <summary>
    ''' Reads a plan in the 2007 PR3D layout. It differs from TradePlanFromBinary2007PR3E only in
    ''' that TradePlanBase is read just when bUpgraded3A is True; when it is False, TradePlanBase is
    ''' not assigned here. Steps use the PR3E step reader, so the PR3D step layout is the same.
    ''' </summary>
    Friend Sub TradePlanFromBinary2007PR3D(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, nPeriodicity As enuPeriodicity, nCompression As Short, oOTUtility As IOTUtility, oReader As BinaryReader, ByRef oTradePlan As ITradePlan, bUpgraded3A As Boolean)
        ' Context fields come from the parameters, not from the stream.
        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        If bUpgraded3A = True Then oTradePlan.TradePlanBase = oReader.ReadString
        Call oReader.ReadBoolean() 'was IsRunning
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        ' At plan level the retired Proportion is a Double, while at step level it is a Single.
        ' The reads must keep these widths or every later field shifts.
        Call oReader.ReadDouble()  'was Proportion
        Dim nNumSteps As Integer, nStep As Integer, oTradeStep As ITradeStep
        ' The stored count drives the loop, so a count of 0 or less reads no steps.
        nNumSteps = oReader.ReadInt32
        For nStep = 0 To nNumSteps - 1
            oTradeStep = New CTradeStep
            Call TradeStepFromBinary2007PR3E(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next
    End Sub
    ''' <summary>
    ''' Reads a plan in the plan-level layout TradePlanToBinary2007PR3E writes: TradePlanBase, then
    ''' the state fields, then a step count and that many steps.
    ''' </summary>
    Friend Sub TradePlanFromBinary2007PR3E(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, nPeriodicity As enuPeriodicity, nCompression As Short, oOTUtility As IOTUtility, oReader As BinaryReader, ByRef oTradePlan As ITradePlan)
        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        oTradePlan.TradePlanBase = oReader.ReadString
        Call oReader.ReadBoolean() 'was IsRunning
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        Call oReader.ReadDouble()  'was Proportion
        Dim nNumSteps As Integer, nStep As Integer, oTradeStep As ITradeStep
        nNumSteps = oReader.ReadInt32
        For nStep = 0 To nNumSteps - 1
            oTradeStep = New CTradeStep
            Call TradeStepFromBinary2007PR3E(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next
    End Sub
    ''' <summary>
    ''' Overload that serialises into its own MemoryStream. When bAppendData is False, the bytes are
    ''' built and then discarded along with the writer.
    ''' </summary>
    Friend Sub TradePlanToBinary2007PR3E(ByRef oTradePlan As ITradePlan, bAppendData As Boolean, oField As dao.Field)
        Dim oMemoryStream As New MemoryStream, oBinary As New BinaryWriter(oMemoryStream)
        Call TradePlanToBinary2007PR3E(oTradePlan, oBinary)
        If bAppendData = True Then Call CDBUtils.AppendBinaryData(oMemoryStream, oField)
        ' Closing the writer also closes the MemoryStream, so this must come after
        ' AppendBinaryData.
        oBinary.Close()
    End Sub
    ''' <summary>
    ''' Writes the plan header and then each step. BinaryWriter.Write(String) throws on Nothing, so
    ''' TradePlanBase must be set, unlike VBARule and the order strings, which are replaced by empty
    ''' strings.
    ''' </summary>
    Friend Sub TradePlanToBinary2007PR3E(ByRef oTradePlan As ITradePlan, oWriter As BinaryWriter)
        oWriter.Write(oTradePlan.TradePlanBase)
        ' The IsRunning and Proportion slots are kept as False and 0 so that readers which skip
        ' them stay aligned.
        oWriter.Write(False) 'was IsRunning
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        oWriter.Write(CDbl(0)) 'was Proportion
        ' NumSteps is written before the loop and the reader trusts it, so it must equal the
        ' number of items Steps enumerates.
        oWriter.Write(oTradePlan.NumSteps)
        Dim oTradeStep As ITradeStep
        For Each oTradeStep In oTradePlan.Steps
            TradeStepToBinary2007PR3E(oTradeStep, oWriter)
        Next
    End Sub
    ''' <summary>
    ''' Reads a step. Proportion here is a Single, and the condition count is followed directly by
    ''' the conditions, each rebuilt through TradeConditionFromBinary2007PR3E.
    ''' </summary>
    Private Sub TradeStepFromBinary2007PR3E(oReader As BinaryReader, oOTUtility As IOTUtility, ByRef oTradeStep As ITradeStep)
        Call oReader.ReadSingle() 'was Proportion
        Call oReader.ReadBoolean() 'was IsRunning
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        Dim nNumConditions As Integer, nCondition As Integer, oTradeCondition As ITradeCondition
        nNumConditions = oReader.ReadInt32
        For nCondition = 0 To nNumConditions - 1
            oTradeCondition = New CTradeCondition
            Call TradeConditionFromBinary2007PR3E(oReader, oOTUtility, oTradeCondition)
            oTradeStep.AddCondition(oTradeCondition)
        Next
    End Sub
    ''' <summary>
    ''' Writes a step and its conditions through TradeConditionToBinary2007PR3E, skipping
    ''' enuUndefined conditions. WrittenConditionCount supplies the count written ahead of them.
    ''' </summary>
    Private Sub TradeStepToBinary2007PR3E(oTradeStep As ITradeStep, oWriter As BinaryWriter)
        ' The order of fields here must mirror TradeStepFromBinary2007PR3I, the reader of the next
        ' upgrade step, field for field.
        oWriter.Write(CSng(0)) 'was Proportion
        oWriter.Write(False) 'was IsRunning
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        oWriter.Write(CDbl(0)) ' version placeholder, which the next step reader skips
        oWriter.Write(WrittenConditionCount(oTradeStep))
        Dim oTradeCondition As ITradeCondition
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
                TradeConditionToBinary2007PR3E(oTradeCondition, oWriter)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works like TradeConditionFromBinary2007PR3A, except that a Boolean after VirtualType is read
    ''' and discarded. Orders are read with OrderDetailsFromBinary2007PR3E, which also fills limit
    ''' direction and unit.
    ''' </summary>
    Private Sub TradeConditionFromBinary2007PR3E(oReader As BinaryReader, oOTUtility As IOTUtility, ByRef oTradeCondition As ITradeCondition)
        Dim oSortedList As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)
        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16
        Call oReader.ReadBoolean() 'Was Reversing Condition
        Dim dSingle As Single, nLen As Integer, nNumParameters As Integer, nParameter As Integer, sStopName As String, sParameterName As String
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            Call OrderDetailsFromBinary2007PR3E(oReader, oTradeCondition.Orders(0))
        End If
        ' enuBoth with a non-stop VirtualType stores no stop block, so nothing is read for it
        ' here.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            nLen = oReader.ReadByte
            sStopName = oReader.ReadChars(nLen)
            nNumParameters = oReader.ReadInt32
            ' When the stored name is missing from the SDK stops collection, this read assigns no
            ' stop, and the test below then sends the condition down the discard path.
            If oSortedList.ContainsKey(sStopName) Then
                oTradeCondition.Stop = oOTUtility.CreateStop(oSortedList.Item(sStopName))
            End If
            If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled = True Then
                For nParameter = 0 To nNumParameters - 1
                    nLen = oReader.ReadByte
                    sParameterName = oReader.ReadChars(nLen)
                    dSingle = oReader.ReadSingle
                    ' A value is applied only when the stored name matches, ignoring case, the
                    ' stop's parameter at the same index.
                    If StrComp(sParameterName, oTradeCondition.Stop.ParameterName(nParameter), CompareMethod.Text) = 0 Then
                        oTradeCondition.Stop.ParameterValue(nParameter) = dSingle
                    End If
                Next
                oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                oTradeCondition.Stop.Unit = oReader.ReadInt16
            Else
                ' The downgrade matches the PR3A reader: enuBoth keeps its order as enuOrder, and
                ' enuVirtual becomes enuUndefined, so it is left out when the step is written
                ' again.
                oTradeCondition.Stop = Nothing
                If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                End If
                ' The discarded names, values, Boolean and Int16 keep the trailing fields aligned.
                For nParameter = 0 To nNumParameters - 1
                    nLen = oReader.ReadByte
                    sParameterName = oReader.ReadChars(nLen)
                    dSingle = oReader.ReadSingle
                Next
                Call oReader.ReadBoolean()
                Call oReader.ReadInt16()
            End If
        End If
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        oTradeCondition.VBARule = oReader.ReadString
    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2007PR3I reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary2007PR3E(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        ' Condition type, virtual type and a False placeholder lead, as in the PR3A writer.
        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))
        oWriter.Write(False)

        ' An empty Orders list still produces a default order block, so the reader always finds
        ' one for enuOrder and enuBoth.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary2007PR3E(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        ' Unlike the PR3A writer, enuVirtual writes a stop block only when VirtualType is enuStop,
        ' the same rule applied to enuBoth. For example, enuVirtual with a non-stop VirtualType
        ' writes no stop block here.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
            StopInfoToBinary(oWriter, tStopInfo, False)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' The rule is stored as an empty string when it is Nothing, because Write(String) rejects
        ' Nothing.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
        ' StopAlwaysActive follows the rule; TradeConditionFromBinary2007PR3E does not read this
        ' field.
        oWriter.Write(oTradeCondition.StopAlwaysActive)
    End Sub

    ''' <summary>
    ''' Writes an order in the layout OrderDetailsFromBinary2007PR3I reads, the reader of the next upgrade step;
    ''' 2007 PR3K reads orders the same way, so the 2007 PR3I writer uses it too.
    ''' </summary>
    Private Sub OrderDetailsToBinary2007PR3E(ByVal oWriter As BinaryWriter, ByVal oTradePlanOrder As ITradePlanOrder)
        ' Field order follows the layout OrderDetailsFromBinary2007PR3E reads, with three
        ' additions: ATRPeriods as an Int32 before TimeLimit, limit direction and unit after the
        ' stop ones, and six Int16 zeros before the dates.
        oWriter.Write(CBool(oTradePlanOrder.OrderSubmitted))
        oWriter.Write(CBool(oTradePlanOrder.OrderFilled))
        oWriter.Write(CBool(oTradePlanOrder.OrderError))
        ' The strings are coalesced to empty because BinaryWriter.Write(String) throws on Nothing.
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
        ' The literal 0 is an Integer, so Write emits four bytes in the slot older readers consume
        ' as PriceType. The 0.0 literals are Doubles that fill the retired slots around
        ' LimitOffset and StopOffset.
        oWriter.Write(0)
        oWriter.Write(CDbl(oTradePlanOrder.LimitOffset))
        oWriter.Write(0.0)
        oWriter.Write(CDbl(oTradePlanOrder.StopOffset))
        oWriter.Write(0.0)
        oWriter.Write(0.0)
        oWriter.Write(0.0)
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetUnit))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetUnit))
        ' Six zero Int16 values fill slots that have no source field in this writer.
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(oTradePlanOrder.DateSubmitted.ToOADate)
        oWriter.Write(oTradePlanOrder.DateExecuted.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedPrice))
        oWriter.Write(CDbl(oTradePlanOrder.ExecutedPrice))
    End Sub
    ''' <summary>
    ''' Reads an order in the same layout as OrderDetailsFromBinary2007PR3A. The only difference is
    ''' that limit direction and unit, which this layout does not store, are set from the stop
    ''' direction and unit. For example, a stored stop unit of 2 also gives a limit unit of 2.
    ''' </summary>
    Public Sub OrderDetailsFromBinary2007PR3E(oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        Call oBin.ReadInt32() 'was PriceType
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        Call oBin.ReadDouble() 'LimitOffsetRational
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        Call oBin.ReadDouble() 'was StopOffsetRational
        Call oBin.ReadDouble() 'was InferredPrice
        Call oBin.ReadDouble() 'was LastPrice
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)
        'Probably the result of an old bug (not sure on which version, but some time in 2003...)
        oTradePlanOrder.LimitOffsetDirection = oTradePlanOrder.StopOffsetDirection
        oTradePlanOrder.LimitOffsetUnit = oTradePlanOrder.StopOffsetUnit
        ' The dates follow directly after the stop unit, because this layout has no limit
        ' direction or unit of its own.
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble
        'Couple of connector route name changes...
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then oTradePlanOrder.OrderRoute = "Default"
    End Sub
    ''' <summary>
    ''' Runs the same read, convert and write pass as UpdateTemplate2007PR3E, but with the PR3I plan
    ''' reader and writer, and records 2007 PR3I as the version.
    ''' </summary>
    Private Sub UpdateTemplate2007PR3I(oDatabase As dao.Database, oOTUtility As IOTUtility, sTemplateName As String, ByRef sVersion As String)
        Dim sSQL As String = "", oRecordset As dao.Recordset, oReader As BinaryReader, oMemory As MemoryStream, oWriter As BinaryWriter, oTradePlanTemplate As ITradePlanTemplate
        Const sBLANK As String = ""
        Const nCOMPRESSION As Integer = 0
        sVersion = "2007 PR3I"
        sSQL = "Select [TradePlanData] From [TemplateData]" 'This is just the one Template we're after...
        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        If oRecordset.EOF() = False Then
            oReader = CDBUtils.ReadBinaryData(oRecordset.Fields("TradePlanData"))
            If Not (oReader Is Nothing) Then
                oTradePlanTemplate = New CTradePlanTemplate
                oTradePlanTemplate.LongPlan = New CTradePlan
                oTradePlanTemplate.ShortPlan = New CTradePlan
                oTradePlanTemplate.TemplateName = oReader.ReadString()
                ' The long plan is read before the short plan, matching the order in which the
                ' blob was written.
                Call TradePlanFromBinary2007PR3I(sBLANK, sBLANK, sBLANK, sBLANK, enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, nCOMPRESSION, oOTUtility, oReader, oTradePlanTemplate.LongPlan)
                Call TradePlanFromBinary2007PR3I(sBLANK, sBLANK, sBLANK, sBLANK, enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, nCOMPRESSION, oOTUtility, oReader, oTradePlanTemplate.ShortPlan)
                oReader.Close()
                oMemory = New MemoryStream
                oWriter = New BinaryWriter(oMemory)
                oWriter.Write(oTradePlanTemplate.TemplateName)
                TradePlanToBinary2007PR3I(oTradePlanTemplate.LongPlan, oWriter)
                TradePlanToBinary2007PR3I(oTradePlanTemplate.ShortPlan, oWriter)
                oRecordset.Edit()
                CDBUtils.AppendBinaryData(oMemory, oRecordset.Fields("TradePlanData"))
                oRecordset.Update()
                ' The writer is closed only after Update, because closing it also closes the
                ' MemoryStream passed to AppendBinaryData.
                oWriter.Close()
            End If
        End If
        oRecordset.Close()
        ' The version is written even when no row or blob was found, and the unfiltered UPDATE
        ' sets it on every Version row.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'" : oDatabase.Execute(sSQL)
    End Sub
End Module
