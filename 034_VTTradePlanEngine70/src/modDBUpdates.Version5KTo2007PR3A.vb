' Upgrades the trade plan template blob in the TradePlanData field of TemplateData through three
' format steps, 2006 PR5K, 2007 PR2C and 2007 PR3A. Each step sets the version label and writes it
' to the Version table. Each UpdateTemplate routine decodes the blob into a fresh CTradePlan with
' its FromBinary reader, then re-encodes it with a ToBinary writer whose layout matches the next
' step's reader. Readers walk plan, steps, conditions and orders in a fixed byte order and discard
' retired fields. Writers emit placeholders so the next reader stays aligned, so the steps must
' run in this order.
Imports VTBase70
Imports System.IO
Imports System.Data

Imports VTUtility70.modDBUtils
Imports VTBrokerageUtility70.CDBUtils
Imports VTBrokerageUtility70.CBinaryUtils
Imports dao

Partial Module modDBUpdates

#Region "5K"

  ''' <summary>
  ''' The caller receives the new version label through sVersion. It is set first, so it holds the
  ''' label even when no template row is converted.
  ''' </summary>
  Private Sub UpdateTemplate5K(ByVal oDatabase As Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)
    sVersion = "2006 PR5K"

    Dim sSQL As String = "Select [TradePlanData] From [TemplateData]"
    Dim oRS As dao.Recordset
    Dim oTradePlan As ITradePlan

    ' A dynaset is opened because the row is edited in place below. Only the first record is read
    ' and rewritten, so TemplateData is handled as a single-row table here.
    oRS = oDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

    If Not oRS.EOF Then
      Dim oBin As BinaryReader = ReadBinaryData(oRS.Fields("TradePlanData"))
      ' A Nothing reader leaves the row untouched, but the version row below is still rewritten.
      If Not (oBin Is Nothing) Then
        oTradePlan = New CTradePlan

        ' The template blob carries no account, symbol, country, exchange, symbol type,
        ' periodicity or compression. These are filled with empty strings, the Invalid enum
        ' members and zero.
        TradePlanFromBinary5K("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, _
                              enuPeriodicity.enuPeriodInvalid, _
                              0, oOTUtility, oBin, oTradePlan)
        oBin.Close()

        ' Edit must come before the field is rewritten, and Update commits the change. In DAO,
        ' closing the recordset without Update discards the edit.
        oRS.Edit()
        TradePlanToBinary5K(oTradePlan, oRS.Fields("TradePlanData"))
        oRS.Update()
      End If
    End If

    oRS.Close()

    ' The version row is rewritten on every call, including when TemplateData has no rows.
    sSQL = "Update [Version] Set [Number] = '" & _
        SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
  End Sub

  ''' <summary>
  ''' Reads the 5K plan header: a length-prefixed base string, a Started flag, CurrentStep and
  ''' PreviousStep as Int32, and InitialQuantity as Single. An Int32 step count and that many steps
  ''' follow. The caller's identity values are copied onto the plan first, because the blob does not
  ''' store them.
  ''' </summary>
  Private Sub TradePlanFromBinary5K(ByVal sAccountName As String, _
                                  ByVal sSymbol As String, _
                                  ByVal sCountry As String, _
                                  ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType, _
                                  ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByVal oReader As BinaryReader, _
                                  ByRef oTradePlan As ITradePlan)

    Dim nNumSteps As Integer
    Dim oTradeStep As ITradeStep
    Dim i As Integer

    oTradePlan.AccountName = sAccountName
    oTradePlan.Symbol = sSymbol
    oTradePlan.Country = sCountry
    oTradePlan.Exchange = sExchange
    oTradePlan.SymbolType = nSymbolType
    oTradePlan.Periodicity = nPeriodicity
    oTradePlan.Compression = nCompression

    oTradePlan.TradePlanBase = oReader.ReadString ' formerly TradePlanTemplate

    oTradePlan.Started = oReader.ReadBoolean
    oTradePlan.CurrentStep = oReader.ReadInt32
    oTradePlan.PreviousStep = oReader.ReadInt32
    oTradePlan.InitialQuantity = oReader.ReadSingle

    nNumSteps = oReader.ReadInt32
    ' A count of zero or less runs no iterations and leaves the plan with no steps. Otherwise
    ' steps are appended in stored order.
    For i = 0 To nNumSteps - 1
      oTradeStep = New CTradeStep

      TradeStepFromBinary5K(oReader, oOTUtility, oTradeStep)
      oTradePlan.AddTradeStep(oTradeStep)
    Next
  End Sub

  ''' <summary>
  ''' Writes the plan in the layout TradePlanFromBinary20072C reads. The plan header and step
  ''' framing match the 5K layout field for field; only each condition gains a trailing rule string.
  ''' </summary>
  Private Sub TradePlanToBinary5K(ByRef oTradePlan As ITradePlan, _
                              ByVal oField As dao.Field)

    Dim oOutput As New MemoryStream
    Dim oBin As BinaryWriter
    Dim oTradeStep As ITradeStep

    oBin = New BinaryWriter(oOutput)

    oBin.Write(oTradePlan.TradePlanBase)

    oBin.Write(oTradePlan.Started)
    oBin.Write(oTradePlan.CurrentStep)
    oBin.Write(oTradePlan.PreviousStep)
    oBin.Write(oTradePlan.InitialQuantity)

    ' NumSteps must equal the number of steps the loop writes, because the reader loops on this
    ' count. Any mismatch shifts every later field.
    oBin.Write(oTradePlan.NumSteps)
    For Each oTradeStep In oTradePlan.Steps
      TradeStepToBinary5K(oTradeStep, oBin)
    Next

    ' The stream is passed to AppendBinaryData before Close, because closing a BinaryWriter also
    ' closes its MemoryStream.
    AppendBinaryData(oOutput, oField)
    oBin.Close()
  End Sub

  ''' <summary>
  ''' Reads one step: a Single and a Boolean that are discarded, the Started and Completed flags,
  ''' two OLE Automation dates stored as Double, then an Int32 condition count and the conditions.
  ''' The two discarded reads skip 4 plus 1 bytes so the flags line up.
  ''' </summary>
  Private Sub TradeStepFromBinary5K(ByVal oReader As BinaryReader, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByRef oTradeStep As ITradeStep)

    Dim i As Integer
    Dim oTradeCondition As ITradeCondition
    Dim nNumConditions As Integer

    oReader.ReadSingle() ' formerly AllInQuantity
    oReader.ReadBoolean() ' formerly AllInOnFirstCondition

    oTradeStep.Started = oReader.ReadBoolean
    oTradeStep.Completed = oReader.ReadBoolean
    ' FromOADate turns the stored Double into a Date; for example, 25569.0 becomes 1 January 1970.
    oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
    oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

    nNumConditions = oReader.ReadInt32
    For i = 0 To nNumConditions - 1
      oTradeCondition = New CTradeCondition

      TradeConditionFromBinary5K(oReader, oOTUtility, oTradeCondition)
      oTradeStep.AddCondition(oTradeCondition)
    Next
  End Sub

  ''' <summary>
  ''' Writes a step in the layout TradeStepFromBinary20072C reads. Zero and False fill the two
  ''' retired slots, so the reader's two discarded reads still consume 5 bytes.
  ''' </summary>
  Private Sub TradeStepToBinary5K(ByVal oTradeStep As ITradeStep, _
                                  ByVal oWriter As BinaryWriter)

    Dim oTradeCondition As ITradeCondition

    oWriter.Write(0.0!) ' formerly AllInQuantity
    oWriter.Write(False) ' AllInOnFirstCondition

    oWriter.Write(oTradeStep.Started)
    oWriter.Write(oTradeStep.Completed)
    oWriter.Write(oTradeStep.StartDate.ToOADate)
    oWriter.Write(oTradeStep.CompletedDate.ToOADate)

    ' The count written must equal the number of conditions the loop below emits, which are only
    ' those whose type is not Undefined. The next reader loops exactly that many times.
    oWriter.Write(WrittenConditionCount(oTradeStep))

    For Each oTradeCondition In oTradeStep.Conditions
      ' Conditions the reader demoted to Undefined, because their stop could not be rebuilt, are
      ' dropped here instead of written.
      If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
        TradeConditionToBinary5K(oTradeCondition, oWriter)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Reads one condition: Int16 condition type and virtual type, order details when the type is
  ''' Order or Both, and a stop block when the type is Virtual or Both and the virtual type is Stop.
  ''' It then reads the level, two dates, two flags and NextStep as Int32.
  ''' </summary>
  Private Sub TradeConditionFromBinary5K(ByVal oReader As BinaryReader, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByRef oTradeCondition As ITradeCondition)

    ' Stop presets from the utility, keyed by preset name, are used to rebuild the stored stop.
    Dim oSDKCollection As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

    oTradeCondition.ConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
    oTradeCondition.VirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)

    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder _
        Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
      ' This layout stores one order per condition, so a blank order is added first and filled in
      ' place as Orders(0).
      oTradeCondition.Orders.Add(New CTradePlanOrder)
      OrderDetailsFromBinary5K(oReader, oTradeCondition.Orders(0))
    End If

    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or _
        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
      If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
        Dim nLen As Integer
        Dim sInPresets As String
        Dim sInProperty As String
        Dim nNumInParams As Integer
        Dim i As Integer
        Dim nLevel As Single

        ' The preset name has a one-byte length prefix, so it is at most 255 long. ReadChars
        ' counts characters, not bytes.
        nLen = oReader.ReadByte()
        sInPresets = oReader.ReadChars(nLen)
        nNumInParams = oReader.ReadInt32

        ' An unknown preset creates no stop. When Stop is then Nothing, the Else branch below
        ' handles the condition.
        If oSDKCollection.ContainsKey(sInPresets) = True Then
          oTradeCondition.Stop = oOTUtility.CreateStop(oSDKCollection.Item(sInPresets))
        End If

        ' Parameters are matched by position and name together: the i-th stored name is compared,
        ' ignoring case, with the stop's i-th parameter name. Its value is applied only when the
        ' names agree; otherwise the value is read and dropped.
        If oTradeCondition.Stop IsNot Nothing AndAlso oTradeCondition.Stop.Compiled Then
          For i = 0 To nNumInParams - 1
            nLen = oReader.ReadByte()
            sInProperty = oReader.ReadChars(nLen)
            nLevel = oReader.ReadSingle()
            If StrComp(sInProperty, oTradeCondition.Stop.ParameterName(i), CompareMethod.Text) = 0 Then
              oTradeCondition.Stop.ParameterValue(i) = nLevel
            End If
          Next

          oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
          oTradeCondition.Stop.Unit = CType(oReader.ReadInt16, enuPriceUnit)
        Else
          ' The stop cannot be rebuilt, so it is cleared and the condition is demoted. Both keeps
          ' its order part and becomes Order, while Virtual becomes Undefined and is later skipped
          ' by the writer.
          oTradeCondition.Stop = Nothing

          If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
          Else
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
          End If

          ' The stored parameters, close-price flag and unit are still consumed exactly as in the
          ' other branch, so the reader stays aligned for the fields that follow.
          For i = 0 To nNumInParams - 1
            nLen = oReader.ReadByte()
            'bad condition
            oReader.ReadChars(nLen)
            oReader.ReadSingle()
          Next

          oReader.ReadBoolean()
          oReader.ReadInt16()
        End If
      End If
    End If

    ' These trailing fields are present for every condition type, including Undefined.
    oTradeCondition.CurrentLevel = oReader.ReadDouble
    oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.ConditionMet = oReader.ReadBoolean
    oTradeCondition.Satisfied = oReader.ReadBoolean
    oTradeCondition.NextStep = oReader.ReadInt32
  End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary20072C reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary5K(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        ' StopInfo is read once here and used only when a stop block is written below.
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo
        Dim i As Integer

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))

        ' The reader always reads order details for Order or Both. When Orders is empty, a blank
        ' CTradePlanOrder is written so the byte count stays the same.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary5A(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        ' The stop block is written under the same test the reader applies: Virtual or Both, with
        ' a Stop virtual type.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
            StopInfoToBinary(oWriter, tStopInfo, False)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' The rule string is new in this layout. If substitutes an empty string for Nothing,
        ' because BinaryWriter.Write throws ArgumentNullException on a null string.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
    End Sub

  ''' <summary>
  ''' Reads one order in this field order: three status flags, route, token and number via
  ''' StringFromBinary, four Int16 enums, an Int32 time limit and two Singles. Offsets follow, with
  ''' retired fields skipped, then two Int16 offset enums, two OA dates and two prices. The skipped
  ''' reads total 36 bytes: one Int32 and four Doubles.
  ''' </summary>
  Public Sub OrderDetailsFromBinary5K(ByVal oBin As BinaryReader, _
                                    ByRef oTradePlanOrder As ITradePlanOrder)

    oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
    oTradePlanOrder.OrderFilled = oBin.ReadBoolean
    oTradePlanOrder.OrderError = oBin.ReadBoolean
    oTradePlanOrder.OrderRoute = StringFromBinary(oBin)
    oTradePlanOrder.OrderToken = StringFromBinary(oBin)
    oTradePlanOrder.OrderNumber = StringFromBinary(oBin)
    oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
    oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
    oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
    oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)
    oTradePlanOrder.TimeLimit = oBin.ReadInt32 ' Formerly =nTimeLimit (OrderDuration)
    oTradePlanOrder.Quantity = oBin.ReadSingle
    oTradePlanOrder.QuantityPercent = oBin.ReadSingle
    oBin.ReadInt32() ' Formerly nLevelType
    oTradePlanOrder.LimitOffset = oBin.ReadDouble ' Formerly LimitLevel
    oBin.ReadDouble() ' Formerly LimitDelta
    oTradePlanOrder.StopOffset = oBin.ReadDouble ' Formerly StopLevel
    oBin.ReadDouble() ' Formerly StopDeltaPercent
    oBin.ReadDouble() ' Formerly Slippage
    oBin.ReadDouble() ' Formerly SlippagePercent
    oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
    oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)

    oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
    oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
    oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
    oTradePlanOrder.ExecutedPrice = oBin.ReadDouble

    ' A route named Dalriza, in any letter case, is stored as Default.
    If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
      oTradePlanOrder.OrderRoute = "Default"
    End If
  End Sub

#End Region

#Region "2007 PR2C"

  ''' <summary>
  ''' Follows the same flow as the 5K step. It reads the layout TradePlanToBinary5K produced and
  ''' writes a plan header with the extra fields TradePlanFromBinary2007PR3A expects.
  ''' </summary>
  Private Sub UpdateTemplate20072C(ByVal oDatabase As Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)
    sVersion = "2007 PR2C"

    Dim sSQL As String = "Select [TradePlanData] From [TemplateData]"
    Dim oRS As dao.Recordset
    Dim oTradePlan As ITradePlan

    oRS = oDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

    ' As in the 5K step, only the first record is converted. The version row is still rewritten
    ' when there is no row or the blob cannot be read.
    If Not oRS.EOF Then
      Dim oBin As BinaryReader = ReadBinaryData(oRS.Fields("TradePlanData"))
      If Not (oBin Is Nothing) Then
        oTradePlan = New CTradePlan

        TradePlanFromBinary20072C("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, _
                              enuPeriodicity.enuPeriodInvalid, _
                              0, oOTUtility, oBin, oTradePlan)
        oBin.Close()

        oRS.Edit()
        TradePlanToBinary20072C(oTradePlan, oRS.Fields("TradePlanData"))
        oRS.Update()
      End If
    End If

    oRS.Close()

    sSQL = "Update [Version] Set [Number] = '" & _
        SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
  End Sub

  ''' <summary>
  ''' Reads a plan header that is byte for byte the one TradePlanToBinary5K writes; the steps are
  ''' read the same way too.
  ''' </summary>
  Private Sub TradePlanFromBinary20072C(ByVal sAccountName As String, _
                                  ByVal sSymbol As String, _
                                  ByVal sCountry As String, _
                                  ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType, _
                                  ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByVal oReader As BinaryReader, _
                                  ByRef oTradePlan As ITradePlan)

    Dim nNumSteps As Integer
    Dim oTradeStep As ITradeStep
    Dim i As Integer

    oTradePlan.AccountName = sAccountName
    oTradePlan.Symbol = sSymbol
    oTradePlan.Country = sCountry
    oTradePlan.Exchange = sExchange
    oTradePlan.SymbolType = nSymbolType
    oTradePlan.Periodicity = nPeriodicity
    oTradePlan.Compression = nCompression

    oTradePlan.TradePlanBase = oReader.ReadString

    oTradePlan.Started = oReader.ReadBoolean
    oTradePlan.CurrentStep = oReader.ReadInt32
    oTradePlan.PreviousStep = oReader.ReadInt32
    oTradePlan.InitialQuantity = oReader.ReadSingle

    nNumSteps = oReader.ReadInt32
    For i = 0 To nNumSteps - 1
      oTradeStep = New CTradeStep

      TradeStepFromBinary20072C(oReader, oOTUtility, oTradeStep)
      oTradePlan.AddTradeStep(oTradeStep)
    Next
  End Sub

  Private Sub TradePlanToBinary20072C(ByRef oTradePlan As ITradePlan, _
                              ByVal oField As dao.Field)

    Dim oOutput As New MemoryStream
    Dim oBin As BinaryWriter
    Dim oTradeStep As ITradeStep

    oBin = New BinaryWriter(oOutput)

    oBin.Write(oTradePlan.TradePlanBase)
    ' Five fields now sit between the base string and CurrentStep: a False flag the reader
    ' drops, Started, a False Completed flag and two OA dates for 1 Jan 1970.
    ' TradePlanFromBinary2007PR3A reads five fields in that gap, so the count, order and sizes
    ' must stay in step with it.
    oBin.Write(False)
    oBin.Write(oTradePlan.Started)
    oBin.Write(False)
    ' #1/1/1970# is in month/day/year order, and ToOADate gives 25569.0 for both date slots.
    oBin.Write(#1/1/1970#.ToOADate)
    oBin.Write(#1/1/1970#.ToOADate)

    oBin.Write(oTradePlan.CurrentStep)
    oBin.Write(oTradePlan.PreviousStep)
    oBin.Write(oTradePlan.InitialQuantity)

    ' The reader loops on this count, so it must match the number of steps written below.
    oBin.Write(oTradePlan.NumSteps)
    For Each oTradeStep In oTradePlan.Steps
      TradeStepToBinary20072C(oTradeStep, oBin)
    Next

    AppendBinaryData(oOutput, oField)
    oBin.Close()
  End Sub

  ''' <summary>
  ''' Same step layout as the 5K step reader; between these versions only the condition body
  ''' changes.
  ''' </summary>
  Private Sub TradeStepFromBinary20072C(ByVal oReader As BinaryReader, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByRef oTradeStep As ITradeStep)

    Dim i As Integer
    Dim oTradeCondition As ITradeCondition
    Dim nNumConditions As Integer

    oReader.ReadSingle() ' AllInQuantity
    oReader.ReadBoolean() ' AllInOnFirstCondition

    oTradeStep.Started = oReader.ReadBoolean
    oTradeStep.Completed = oReader.ReadBoolean
    oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
    oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

    nNumConditions = oReader.ReadInt32
    For i = 0 To nNumConditions - 1
      oTradeCondition = New CTradeCondition

      TradeConditionFromBinary20072C(oReader, oOTUtility, oTradeCondition)
      oTradeStep.AddCondition(oTradeCondition)
    Next
  End Sub

  ''' <summary>
  ''' Writes a step for the 2007 PR3A step reader, with the same 5-byte placeholder and the same
  ''' rule of skipping Undefined conditions.
  ''' </summary>
  Private Sub TradeStepToBinary20072C(ByVal oTradeStep As ITradeStep, _
                                  ByVal oWriter As BinaryWriter)

    Dim oTradeCondition As ITradeCondition

    oWriter.Write(0.0!) ' AllInQuantity
    oWriter.Write(False) ' AllInOnFirstCondition

    oWriter.Write(oTradeStep.Started)
    oWriter.Write(oTradeStep.Completed)
    oWriter.Write(oTradeStep.StartDate.ToOADate)
    oWriter.Write(oTradeStep.CompletedDate.ToOADate)

    ' As in the 5K writer, this count must equal the number of non-Undefined conditions the loop
    ' writes.
    oWriter.Write(WrittenConditionCount(oTradeStep))

    For Each oTradeCondition In oTradeStep.Conditions
      If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
        TradeConditionToBinary20072C(oTradeCondition, oWriter)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Same as the 5K condition reader, except for the trailing VBARule string that
  ''' TradeConditionToBinary5K writes.
  ''' </summary>
  Private Sub TradeConditionFromBinary20072C(ByVal oReader As BinaryReader, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByRef oTradeCondition As ITradeCondition)

    Dim oSDKCollection As SortedList = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

    oTradeCondition.ConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
    oTradeCondition.VirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)

    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder _
        Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
      oTradeCondition.Orders.Add(New CTradePlanOrder)
      OrderDetailsFromBinary20072C(oReader, oTradeCondition.Orders(0))
    End If

    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or _
        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
      If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
        Dim nLen As Integer
        Dim sInPresets As String
        Dim sInProperty As String
        Dim nNumInParams As Integer
        Dim i As Integer
        Dim nLevel As Single

        nLen = oReader.ReadByte()
        sInPresets = oReader.ReadChars(nLen)
        nNumInParams = oReader.ReadInt32

        If oSDKCollection.ContainsKey(sInPresets) = True Then
          oTradeCondition.Stop = oOTUtility.CreateStop(oSDKCollection.Item(sInPresets))
        End If

        If oTradeCondition.Stop IsNot Nothing AndAlso oTradeCondition.Stop.Compiled Then
          For i = 0 To nNumInParams - 1
            nLen = oReader.ReadByte()
            sInProperty = oReader.ReadChars(nLen)
            nLevel = oReader.ReadSingle()
            If StrComp(sInProperty, oTradeCondition.Stop.ParameterName(i), CompareMethod.Text) = 0 Then
              oTradeCondition.Stop.ParameterValue(i) = nLevel
            End If
          Next

          oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
          oTradeCondition.Stop.Unit = CType(oReader.ReadInt16, enuPriceUnit)
        Else
          ' The same demotion as in the 5K reader applies: Both falls back to Order and Virtual
          ' becomes Undefined.
          oTradeCondition.Stop = Nothing

          If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
          Else
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
          End If

          For i = 0 To nNumInParams - 1
            nLen = oReader.ReadByte()
            'bad condition
            oReader.ReadChars(nLen)
            oReader.ReadSingle()
          Next

          oReader.ReadBoolean()
          oReader.ReadInt16()
        End If
      End If
    End If

    oTradeCondition.CurrentLevel = oReader.ReadDouble
    oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.ConditionMet = oReader.ReadBoolean
    oTradeCondition.Satisfied = oReader.ReadBoolean
    oTradeCondition.NextStep = oReader.ReadInt32
    ' The rule string is the last field of this layout, so the condition ends here in the stream.
    oTradeCondition.VBARule = oReader.ReadString
  End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2007PR3A reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary20072C(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        ' StopInfo is read once here and used only when a stop block is written below.
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo
        Dim i As Integer

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary5A(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        ' This test writes a stop block for any Virtual condition whatever its virtual type, and
        ' for Both only when the virtual type is Stop.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            StopInfoToBinary(oWriter, tStopInfo, False)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' Nothing becomes an empty string, for the same reason as in the 5K writer.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
    End Sub

  ''' <summary>
  ''' Uses the same field order, skipped 36 bytes and route rename at the end as
  ''' OrderDetailsFromBinary5K.
  ''' </summary>
  Public Sub OrderDetailsFromBinary20072C(ByVal oBin As BinaryReader, _
                                    ByRef oTradePlanOrder As ITradePlanOrder)

    oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
    oTradePlanOrder.OrderFilled = oBin.ReadBoolean
    oTradePlanOrder.OrderError = oBin.ReadBoolean
    oTradePlanOrder.OrderRoute = StringFromBinary(oBin)
    oTradePlanOrder.OrderToken = StringFromBinary(oBin)
    oTradePlanOrder.OrderNumber = StringFromBinary(oBin)
    oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
    oTradePlanOrder.OrderAction = CType(oBin.ReadInt16, IOrder.enuOrderAction)
    oTradePlanOrder.OrderType = CType(oBin.ReadInt16, IOrder.enuOrderType)
    oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16, IOrder.enuTimeInForce)
    oTradePlanOrder.TimeLimit = oBin.ReadInt32
    oTradePlanOrder.Quantity = oBin.ReadSingle
    oTradePlanOrder.QuantityPercent = oBin.ReadSingle
    oBin.ReadInt32()
    oTradePlanOrder.LimitOffset = oBin.ReadDouble
    oBin.ReadDouble()
    oTradePlanOrder.StopOffset = oBin.ReadDouble
    oBin.ReadDouble()
    oBin.ReadDouble()
    oBin.ReadDouble()
    oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16, IOrder.enuOffsetDirection)
    oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16, IOrder.enuOffsetUnit)

    oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
    oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
    oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
    oTradePlanOrder.ExecutedPrice = oBin.ReadDouble

    If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
      oTradePlanOrder.OrderRoute = "Default"
    End If
  End Sub

#End Region

#Region "2007 PR3A - 1st Version of Addition of Trade Plan Name"

  ''' <summary>
  ''' Reads the layout TradePlanToBinary20072C wrote and re-encodes the plan with
  ''' TradePlanToBinary2007PR3A, asking that writer to store the result.
  ''' </summary>
  Private Sub UpdateTemplate2007PR3A(ByVal oDatabase As Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)
    sVersion = "2007 PR3A"

    Dim sSQL As String = "Select [TradePlanData] From [TemplateData]"
    Dim oRS As dao.Recordset
    Dim oTradePlan As ITradePlan

    oRS = oDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

    If Not oRS.EOF Then
      Dim oBin As BinaryReader = ReadBinaryData(oRS.Fields("TradePlanData"))
      If Not (oBin Is Nothing) Then
        oTradePlan = New CTradePlan

        TradePlanFromBinary2007PR3A("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, _
                              enuPeriodicity.enuPeriodInvalid, _
                              0, oOTUtility, oBin, oTradePlan)
        oBin.Close()

        oRS.Edit()
        ' True makes the writer append the new bytes to the field; with False the field would be
        ' left as Edit found it.
        TradePlanToBinary2007PR3A(oTradePlan, True, oRS.Fields("TradePlanData"))
        oRS.Update()
      End If
    End If

    oRS.Close()

    sSQL = "Update [Version] Set [Number] = '" & _
        SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
  End Sub

  ''' <summary>
  ''' Reads the PR3A plan header: base string, a discarded flag, Started, Completed, StartDate and
  ''' CompletedDate, then CurrentStep, PreviousStep, InitialQuantity and the steps. These are the
  ''' five fields TradePlanToBinary20072C places between the base string and CurrentStep.
  ''' </summary>
  Friend Sub TradePlanFromBinary2007PR3A(ByVal sAccountName As String, _
                                  ByVal sSymbol As String, _
                                  ByVal sCountry As String, _
                                  ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType, _
                                  ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByVal oReader As BinaryReader, _
                                  ByRef oTradePlan As ITradePlan)

    Dim nNumSteps As Integer
    Dim oTradeStep As ITradeStep
    Dim i As Integer

    oTradePlan.AccountName = sAccountName
    oTradePlan.Symbol = sSymbol
    oTradePlan.Country = sCountry
    oTradePlan.Exchange = sExchange
    oTradePlan.SymbolType = nSymbolType
    oTradePlan.Periodicity = nPeriodicity
    oTradePlan.Compression = nCompression

    oTradePlan.TradePlanBase = oReader.ReadString
    oReader.ReadBoolean() ' was ProgressWithTime

    oTradePlan.Started = oReader.ReadBoolean
    oTradePlan.Completed = oReader.ReadBoolean
    oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
    oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
    oTradePlan.CurrentStep = oReader.ReadInt32
    oTradePlan.PreviousStep = oReader.ReadInt32
    oTradePlan.InitialQuantity = oReader.ReadSingle

    nNumSteps = oReader.ReadInt32
    For i = 0 To nNumSteps - 1
      oTradeStep = New CTradeStep

      TradeStepFromBinary2007PR3A(oReader, oOTUtility, oTradeStep)
      oTradePlan.AddTradeStep(oTradeStep)
    Next
  End Sub

  ''' <summary>
  ''' Writes two copies of TradePlanBase, Started, a True and a False flag, a start date and a
  ''' completed date, CurrentStep, PreviousStep, InitialQuantity, a zero Double, then the steps.
  ''' When bAppendData is False the bytes are built and discarded, and the field is not touched.
  ''' </summary>
  Friend Sub TradePlanToBinary2007PR3A(ByRef oTradePlan As ITradePlan, _
                             ByVal bAppendData As Boolean, _
                             ByVal oField As dao.Field)

    Dim oOutput As New MemoryStream
    Dim oBin As BinaryWriter
    Dim oTradeStep As ITradeStep

    oBin = New BinaryWriter(oOutput)

    oBin.Write(oTradePlan.TradePlanBase)
    ' The same string fills both leading string slots of this layout.
    oBin.Write(oTradePlan.TradePlanBase)
    oBin.Write(oTradePlan.Started)
    oBin.Write(True) ' was ProgressWithTime
    oBin.Write(False) ' was EndedDueToLossWithWithdraw

    ' The plan's start date is taken from its first step. A plan with no steps gets 1 January
    ' 1970, written as OA date 25569.0.
    If oTradePlan.Steps.Count > 0 Then
      oBin.Write(oTradePlan.Steps(0).StartDate.ToOADate)
    Else
      oBin.Write(#1/1/1970#.ToOADate)
    End If

    oBin.Write(#1/1/1970#.ToOADate) ' CompletedDate

    oBin.Write(oTradePlan.CurrentStep)
    oBin.Write(oTradePlan.PreviousStep)
    oBin.Write(oTradePlan.InitialQuantity)
    ' This Double comes after InitialQuantity and before the step count, so its position and
    ' 8-byte size are part of the layout.
    oBin.Write(0.0R) ' RiskPerShare

    oBin.Write(oTradePlan.NumSteps)
    For Each oTradeStep In oTradePlan.Steps
      TradeStepToBinary2007PR3A(oTradeStep, oBin)
    Next

    ' AppendBinaryData runs before Close, because closing the writer also closes the MemoryStream.
    If bAppendData = True Then AppendBinaryData(oOutput, oField)
    oBin.Close()
  End Sub

  ''' <summary>
  ''' Uses the same step layout as the two earlier step readers, handing each condition to
  ''' TradeConditionFromBinary2007PR3A.
  ''' </summary>
  Private Sub TradeStepFromBinary2007PR3A(ByVal oReader As BinaryReader, _
                                  ByVal oOTUtility As IOTUtility, _
                                  ByRef oTradeStep As ITradeStep)

    Dim i As Integer
    Dim oTradeCondition As ITradeCondition
    Dim nNumConditions As Integer

    oReader.ReadSingle() ' AllInQuantity
    oReader.ReadBoolean() ' AllInOnFirstCondition

    oTradeStep.Started = oReader.ReadBoolean
    oTradeStep.Completed = oReader.ReadBoolean
    oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
    oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

    ' Each condition is read in full before the next, so the condition reader must consume every
    ' byte its writer emitted, or every later condition shifts.
    nNumConditions = oReader.ReadInt32
    For i = 0 To nNumConditions - 1
      oTradeCondition = New CTradeCondition

      TradeConditionFromBinary2007PR3A(oReader, oOTUtility, oTradeCondition)
      oTradeStep.AddCondition(oTradeCondition)
    Next
  End Sub

#End Region

End Module
