' Converts trade plan data stored in the 2010PR3L binary layout. TradeStepFromBinary2010PR3L reads
' a step and passes each condition to TradeConditionFromBinary2010PR3L. That routine passes each
' order to OrderDetailsFromBinary2010PR3L and rebuilds any stop from the SDK stop collection.
' TradeStepToBinary2010PR3L and TradeConditionToBinary2010PR3L write the same objects back in the
' current layout. Each reader must consume fields in the exact stored order, including fields it
' discards, or every later field is misread. A condition whose stop cannot be rebuilt may become
' undefined, and the step writer drops such conditions.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VTBase70
Imports VTUtility70

Partial Module modDBUpdates

    ''' <summary>
    ''' Reads the step header (two flags and two dates), then a condition count followed by that
    ''' many conditions, each read in full before the next begins.
    ''' </summary>
    Private Sub TradeStepFromBinary2010PR3L(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeStep As ITradeStep)
        Dim i As Integer, nCount As Integer
        Dim oTradeCondition As ITradeCondition
        
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        ' Dates are stored as OLE Automation doubles and converted back with Date.FromOADate.
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        
        nCount = oReader.ReadInt32
        
        ' A count of zero or less runs no iterations and adds no conditions.
        For i = 0 To nCount - 1
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2010PR3L(oReader, oOTUtility, oTradeCondition)
            oTradeStep.AddCondition(oTradeCondition)
        Next i

    End Sub

    Private Sub TradeStepToBinary2010PR3L(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        ' This count must equal the number of conditions the loop below actually writes (the
        ' non-undefined ones), because a reader uses it to decide how many conditions to parse.
        oWriter.Write(WrittenConditionCount(oTradeStep))

        For Each oTradeCondition As ITradeCondition In oTradeStep.Conditions
            ' Undefined conditions are skipped, including those the reader downgraded after their
            ' stop could not be rebuilt.
            If oTradeCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
                TradeConditionToBinary2010PR3L(oTradeCondition, oWriter)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads one condition: type codes, then orders and/or stop data depending on the type, then a
    ''' fixed tail of state fields that is read for every type.
    ''' </summary>
    Private Sub TradeConditionFromBinary2010PR3L(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeCondition As ITradeCondition)
        Dim oStopCollection As SortedList
        Dim i As Integer, j As Integer
        Dim nCount As Integer, nNumParams As Integer
        Dim nStringSize As Integer
        Dim oOrder As ITradePlanOrder
        Dim sStopName As String
        Dim sParamName As String
        Dim fParamValue As Single

        ' The SDK stop collection is keyed by stop name and is used below to find the stop the
        ' condition refers to.
        oStopCollection = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        oTradeCondition.ConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
        oTradeCondition.VirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)
        ' This Int32 is read and discarded only to keep the stream aligned; the writer in this
        ' module emits no such field.
        oReader.ReadInt32()

        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder) Or _
            (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) Then
            nCount = oReader.ReadInt32
            For i = 0 To nCount - 1
                oOrder = New CTradePlanOrder
                OrderDetailsFromBinary2010PR3L(oReader, oOrder)
                oTradeCondition.Orders.Add(oOrder)
            Next i

        End If

        ' Stop data is present only for Virtual or Both conditions whose virtual type is Stop;
        ' other virtual types read nothing here.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual) Or _
            (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) Then
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
                ' The name length is a single byte, so a stored name holds at most 255 characters.
                nStringSize = oReader.ReadByte
                sStopName = New String(oReader.ReadChars(nStringSize))
                nNumParams = oReader.ReadInt32
                ' If the name is no longer in the collection, no stop is created, and the else
                ' branch below handles the condition.
                If oStopCollection.ContainsKey(sStopName) Then
                    oTradeCondition.Stop = oOTUtility.CreateStop(oStopCollection(sStopName))
                End If
                ' Parameters are applied only to a stop that exists and is compiled; otherwise the
                ' stored stop data is skipped.
                If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then

                    For i = 0 To nNumParams - 1
                        nStringSize = oReader.ReadByte
                        sParamName = New String(oReader.ReadChars(nStringSize))
                        fParamValue = oReader.ReadSingle
                        ' A stored value is kept only when its name matches the stop's parameter
                        ' at the same index, ignoring case. For example, stored "period" matches
                        ' parameter 0 "Period". A renamed or reordered parameter keeps its
                        ' default, but its bytes are still consumed.
                        If StrComp(sParamName, oTradeCondition.Stop.ParameterName(i), vbTextCompare) = 0 Then
                            oTradeCondition.Stop.ParameterValue(i) = fParamValue
                        End If
                    Next i

                    oTradeCondition.Stop.EntryCalcOption = oReader.ReadInt32

                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16
                    ' Called after all stop fields are set so the condition's stop info reflects
                    ' the loaded values.
                    oTradeCondition.RefreshStopInfo()

                Else

                    oTradeCondition.Stop = Nothing

                    ' Without its stop, a Both condition keeps only its orders and becomes Order,
                    ' while a Virtual condition has nothing left and becomes Undefined.
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                    End If
                    'Stop has Been Deleted, Read the rest of the String and throw it away.
                    For i = 0 To nNumParams - 1
                        nStringSize = oReader.ReadByte
                        oReader.ReadChars(nStringSize)
                        oReader.ReadSingle()
                    Next i
                    oReader.ReadInt32()
                    oReader.ReadBoolean()
                    oReader.ReadInt16()

                End If
            End If

        End If

        ' The tail is read for every condition type, including ones just downgraded.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        ' ReadString expects the BinaryWriter length-prefixed string format.
        oTradeCondition.VBARule = oReader.ReadString

        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean

    End Sub

    ''' <summary>
    ''' Writes a condition in the current layout, the one CTradeCondition.FromBinary reads.
    ''' </summary>
    Private Sub TradeConditionToBinary2010PR3L(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        ' Stop info is taken once, before writing, and passed whole to StopInfoToBinary.
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oWriter.Write(oTradeCondition.Orders.Count)
            For Each oOrder As ITradePlanOrder In oTradeCondition.Orders
                oOrder.ToBinary(oWriter)
            Next
        End If

        ' Stop info is written for any Virtual condition, but for Both only when its virtual type
        ' is Stop.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            StopInfoToBinary(oWriter, tStopInfo, True)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' A Nothing rule is written as an empty string, because BinaryWriter.Write(String) rejects
        ' Nothing.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
        oWriter.Write(oTradeCondition.StopAlwaysActive)
        oWriter.Write(oTradeCondition.SimBasedTesting)
    End Sub


    ''' <summary>
    ''' Reads one order as a fixed sequence of fields, followed by an option block only for call and
    ''' put orders. The stored route name is normalised at the end.
    ''' </summary>
    Public Sub OrderDetailsFromBinary2010PR3L(ByVal oBin As System.IO.BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)

        ' The order class is read first because it decides whether the option block follows.
        oTradePlanOrder.OrderClass = CType(oBin.ReadInt16, IOrder.enuOrderClass)
        oTradePlanOrder.LegID = oBin.ReadInt32
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = oBin.ReadString
        oTradePlanOrder.OrderToken = oBin.ReadString
        oTradePlanOrder.OrderNumber = oBin.ReadString
        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16, IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16(), IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16(), IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16(), IOrder.enuTimeInForce)
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        oTradePlanOrder.TriggerTime = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedStopPrice = oBin.ReadDouble
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16(), IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16(), IOrder.enuOffsetUnit)
        oTradePlanOrder.LimitOffsetDirection = CType(oBin.ReadInt16(), IOrder.enuOffsetDirection)
        oTradePlanOrder.LimitOffsetUnit = CType(oBin.ReadInt16(), IOrder.enuOffsetUnit)
        oTradePlanOrder.TriggerAtTime = oBin.ReadBoolean
        oTradePlanOrder.AllorNone = oBin.ReadBoolean
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble
                
        ' Option fields exist in the stream only for Call and Put orders, so reading them for
        ' other classes would shift every later field.
        If (oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuCall) Or (oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuPut) Then

            oTradePlanOrder.OptionRoll = oBin.ReadInt32
            oTradePlanOrder.OptionExpiration = oBin.ReadInt32
            oTradePlanOrder.OptionITM = oBin.ReadBoolean
            oTradePlanOrder.OptionOffset = oBin.ReadInt16
            oTradePlanOrder.OptionOffsetAmount = oBin.ReadSingle

            If oTradePlanOrder.OrderSubmitted Then
                'Only save Contract if this order has been submitted.
                oTradePlanOrder.OptionContract = New COption
                ' COption.FromBinary consumes the contract's own fields from the same reader.
                oTradePlanOrder.OptionContract.FromBinary(oBin)
            End If

        End If

        ' The match ignores case, so any casing of the old route name is replaced.
        If StrComp(oTradePlanOrder.OrderRoute, DALRIZA_ROUTE, vbTextCompare) = 0 Then
            'In 4.0 OrderRoute was changed to Default
            'was once called Dalriza
            oTradePlanOrder.OrderRoute = DEFAULT_ROUTE
        End If

    End Sub

End Module
