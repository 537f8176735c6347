' Upgrades the binary trade plan template stored in the TemplateData table through two format
' steps, 2010 PR3G and 2010 PR3H, and records each step in the Version table. Each step reads the
' stored blob into fresh template objects using its own readers: template name, long plan, short
' plan, then nested steps, conditions, orders and stops. It then writes the objects back with its
' own writers, which emit the layout the following step's readers expect, so a version's reader
' and writer are not mirror images. Readers must consume every field, including discarded ones,
' because the blob has no field markers and one missed byte shifts everything after it. Option
' Strict Off lets Int16 reads go straight into enum properties and lets ReadChars results go into
' String variables.
Option Strict Off
Option Explicit On

Imports System.IO

Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70.CDBUtils

Partial Friend Module modDBUpdates

#Region "2010 PR3G"

    ''' <summary>
    ''' Converts the stored template from the 2010 PR3G layout into the layout the 2010 PR3H readers
    ''' expect, rewrites the row, then stamps the version.
    ''' </summary>
    Private Sub UpdateTemplate2010PR3G(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByVal sTemplateName As String, ByRef sVersion As String)
        Dim sSQL As String
        Dim rs As dao.Recordset
        Dim oReader As BinaryReader
        Dim oTradePlanTemplateNew As ITradePlanTemplate
        Dim oMemStream As MemoryStream
        Dim oWriter As BinaryWriter

        ' Set first so the caller gets the version label through the ByRef argument, and so the
        ' version update at the end writes this label.
        sVersion = "2010 PR3G"

        'Setup Query to retrieve the binary information
        sSQL = "Select [TradePlanData] From [TemplateData]"

        'Open the recordset
        rs = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        ' Only the current (first) row of TemplateData is converted, since there is no MoveNext.
        ' With an empty table nothing is rewritten, but the version update below still runs.
        If rs.EOF = False Then

            'Make a binary reader from the data field
            oReader = ReadBinaryData(rs.Fields("TradePlanData"))

            ' When ReadBinaryData yields Nothing the row is left as it was, and the version is
            ' still advanced.
            If oReader Is Nothing = False Then

                ' The plan objects must exist before reading, because TradePlanFromBinary2010PR3G
                ' fills the plan it is given instead of creating one.
                oTradePlanTemplateNew = New CTradePlanTemplate
                oTradePlanTemplateNew.LongPlan = New CTradePlan
                oTradePlanTemplateNew.ShortPlan = New CTradePlan

                'Load the new trade plan template from the old binary stream.

                oTradePlanTemplateNew.TemplateName = oReader.ReadString

                'Load long plan
                TradePlanFromBinary2010PR3G("", "", "", "", -1, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplateNew.LongPlan)

                'Load short plan
                TradePlanFromBinary2010PR3G("", "", "", "", -1, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplateNew.ShortPlan)

                'Close reader.
                oReader.Close()

                'Create the new memory stream and update the data.
                oMemStream = New MemoryStream
                ' The new blob is written in the same order it was read: template name, long plan,
                ' short plan.
                oWriter = New BinaryWriter(oMemStream)

                'Write the template name
                oWriter.Write(oTradePlanTemplateNew.TemplateName)

                'Write the long plan
                TradePlanToBinary2010PR3G(oTradePlanTemplateNew.LongPlan, oWriter)

                'Write the short plan
                TradePlanToBinary2010PR3G(oTradePlanTemplateNew.ShortPlan, oWriter)

                'Update the records with the new binary data.
                rs.Edit()
                ' The whole memory stream is handed to the field while the recordset is in edit
                ' mode; Update then commits it to the row.
                AppendBinaryData(oMemStream, rs.Fields("TradePlanData"))
                rs.Update()

                'Close writer.
                oWriter.Close()

            End If

        End If

        'Close the recordset
        rs.Close()

        'Update the version
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        ' Runs whenever no earlier call threw, whether or not a row was converted; an exception
        ' while reading or writing leaves the old version number in place.
        oDatabase.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' Fills an existing plan from the 2010 PR3G plan layout. Account, symbol, exchange and timing
    ''' fields come from the arguments, not the stream; the template updaters pass empty strings,
    ''' -1, enuPeriodInvalid and 0. The stream holds the base string, header fields, a step count
    ''' and that many steps.
    ''' </summary>
    Friend Sub TradePlanFromBinary2010PR3G(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader, ByRef oTradePlan As ITradePlan)
        Dim i As Integer
        Dim oStep As ITradeStep
        Dim nNumSteps As Integer

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        oTradePlan.TradePlanBase = oReader.ReadString
        ' A boolean kept only for position; its value is dropped, and the PR3G writer puts False
        ' back in its slot.
        oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean()
        ' Dates are stored as OLE Automation doubles, converted with FromOADate here and ToOADate
        ' in the writers, so they round-trip as the same double.
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32()
        oTradePlan.PreviousStep = oReader.ReadInt32()
        oTradePlan.InitialQuantity = oReader.ReadSingle()
        ' A double that is read and dropped; the PR3G writer writes 0.0 here, while the PR3H
        ' writer leaves it out entirely.
        oReader.ReadDouble()

        ' Steps follow immediately; a count of 0 or less runs the loop zero times and the plan
        ' gets no steps.
        nNumSteps = oReader.ReadInt32()

        For i = 0 To nNumSteps - 1
            oStep = New CTradeStep
            ' Each call reads one step including all its conditions, so the next iteration starts
            ' exactly at the following step's bytes.
            TradeStepFromBinary2010PR3G(oReader, oOTUtility, oStep)
            oTradePlan.AddTradeStep(oStep)
        Next i
    End Sub

    ''' <summary>
    ''' Serializes a plan into a fresh memory stream and stores the bytes into oField only when
    ''' bAppendData is True; with False the bytes are built and then dropped.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3G(ByRef oTradePlan As ITradePlan, ByVal bAppendData As Boolean, ByVal oField As dao.Field)
        Dim oMemStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oMemStream)

        TradePlanToBinary2010PR3G(oTradePlan, oWriter)

        If bAppendData = True Then
            AppendBinaryData(oMemStream, oField)
        End If

        ' Closed after AppendBinaryData because closing a BinaryWriter also closes its
        ' MemoryStream, so the stream stays open while the field is written.
        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Writes a plan in the layout TradePlanFromBinary2010PR3H reads: base string, a False filler,
    ''' state flags, two OA dates, step indexes, initial quantity, a 0.0 double filler, the step
    ''' count and then each step.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3G(ByRef oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)
        Dim oStep As ITradeStep
        oWriter.Write(oTradePlan.TradePlanBase)
        oWriter.Write(False)
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        ' An 8-byte Double filler that the PR3H plan reader skips before the step count.
        oWriter.Write(0.0)
        ' The reader loops exactly this many times, so the count has to equal the number of items
        ' the Steps loop below writes.
        oWriter.Write(oTradePlan.NumSteps)

        For Each oStep In oTradePlan.Steps
            TradeStepToBinary2010PR3G(oStep, oWriter)
        Next oStep

    End Sub

    ''' <summary>
    ''' Reads one step in the 2010 PR3G layout: 5 bytes of dropped fields (a Single and a Boolean),
    ''' the state flags, two OA dates, then a condition count and the conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary2010PR3G(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeStep As ITradeStep)
        Dim oCondition As ITradeCondition            'Holds the current condition when re-constructing from binary.
        Dim i, nNumConditions As Integer                'Loop counter and number of condtions.

        'Reconstruct this step from the passed binary data.
        oReader.ReadSingle()        'Was Amount
        oReader.ReadBoolean()       'Was RelativePercent boolean
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

        'Number of conditions for this step.
        nNumConditions = oReader.ReadInt32()

        ' Each condition is read fully, including its order and stop data, before being added,
        ' which keeps the reader aligned for the next one.
        For i = 0 To nNumConditions - 1
            oCondition = New CTradeCondition
            TradeConditionFromBinary2010PR3G(oReader, oOTUtility, oCondition)
            oTradeStep.AddCondition(oCondition)
        Next
    End Sub

    ''' <summary>
    ''' Writes a step in the layout TradeStepFromBinary2010PR3H reads, which still expects the old
    ''' Single and Boolean fields at the front.
    ''' </summary>
    Private Sub TradeStepToBinary2010PR3G(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)

        Dim oCondition As ITradeCondition

        ' A 4-byte Single 0 plus a 1-byte False: the 5 filler bytes the PR3H step reader skips.
        oWriter.Write(0.0!)
        oWriter.Write(False)
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        ' The reader loops by this count, so it must equal the number of conditions the loop below
        ' writes, which leaves out those with ConditionType 0.
        oWriter.Write(WrittenConditionCount(oTradeStep))
        For Each oCondition In oTradeStep.Conditions
            If oCondition.ConditionType <> 0 Then
                TradeConditionToBinary2010PR3G(oCondition, oWriter)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads one condition in the 2010 PR3G layout and may change its ConditionType when a stop
    ''' cannot be rebuilt. The header is an Int16 type, an Int16 virtual type and a Boolean, 5 bytes
    ''' in all.
    ''' </summary>
    Private Sub TradeConditionFromBinary2010PR3G(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeCondition As ITradeCondition)

        Dim oStops As SortedList
        Dim i As Integer
        Dim nStrLen, nNumPrms As Integer
        Dim sStr, sSDKStopName As String
        Dim snVal As Single

        ' The stop collection is used below to look up stops by name; it is fetched for every
        ' condition read, whether or not the condition has a stop.
        oStops = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        'Reconstruct this condition from the passed binary data.
        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16
        oReader.ReadBoolean()   'was Decrease Proximity boolean

        ' The condition is new, so the order added here becomes Orders(0); this layout carries
        ' exactly one order per order-type condition.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary2010PR3G(oReader, oTradeCondition.Orders(0))
        End If

        ' Stop data exists only for virtual or both types whose VirtualType is enuStop; any other
        ' virtual type adds no bytes here.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
                ' Names are stored as a one-byte length followed by that many characters, so a
                ' name is at most 255 characters long; an Int32 parameter count follows the name.
                nStrLen = oReader.ReadByte
                sSDKStopName = oReader.ReadChars(nStrLen)
                nNumPrms = oReader.ReadInt32
                ' A stop is created only when its name is found in the SDK stop collection.
                If oStops.Contains(sSDKStopName) Then oTradeCondition.Stop = oOTUtility.CreateStop(oStops.Item(sSDKStopName))
                ' Parameter values are applied only to a stop that exists and is compiled;
                ' otherwise the Else branch discards the stop and skips the same bytes.
                If oTradeCondition.Stop Is Nothing = False AndAlso oTradeCondition.Stop.Compiled Then
                    For i = 0 To nNumPrms - 1
                        nStrLen = oReader.ReadByte
                        sStr = oReader.ReadChars(nStrLen)
                        snVal = oReader.ReadSingle
                        ' Parameters are matched by position and checked by name without regard to
                        ' case; when the name at index i differs, the stored value is read but not
                        ' applied and the stop keeps its own value.
                        If StrComp(sStr, oTradeCondition.Stop.ParameterName(i), CompareMethod.Text) = 0 Then
                            oTradeCondition.Stop.ParameterValue(i) = snVal
                        End If
                    Next
                    ' These three fields (Int32, Boolean, Int16) follow the parameter list in both
                    ' branches.
                    oTradeCondition.Stop.EntryCalcOption = oReader.ReadInt32()
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean()
                    oTradeCondition.Stop.Unit = oReader.ReadInt16
                Else
                    ' Without a usable stop the virtual part is removed: enuBoth becomes enuOrder
                    ' and keeps its order, and enuVirtual becomes enuUndefined.
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                    End If
                    ' The parameter records and the three trailing fields are still read and
                    ' thrown away, or the common fields below would read stop bytes. For example,
                    ' each of 2 parameters takes a length byte, its name characters and a 4-byte
                    ' Single, and then 4 + 1 + 2 = 7 bytes follow.
                    For i = 0 To nNumPrms - 1
                        nStrLen = oReader.ReadByte
                        sStr = oReader.ReadChars(nStrLen)
                        snVal = oReader.ReadSingle
                    Next i
                    oReader.ReadInt32()
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            End If
        End If

        ' These fields close every condition, whichever branches ran above.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean()
        oTradeCondition.Satisfied = oReader.ReadBoolean()
        oTradeCondition.NextStep = oReader.ReadInt32()
        oTradeCondition.VBARule = oReader.ReadString()
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean
    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2010PR3H reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary2010PR3G(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        ' Stop data is written from StopInfo rather than from the Stop object that the readers
        ' fill.
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))
        ' An Integer literal, so this writes 4 bytes. The new header is 2 + 2 + 4 = 8 bytes, where
        ' the PR3G header was 2 + 2 + 1 = 5.
        oWriter.Write(0)

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' An Int32 order count, always 1 here because only one order is written;
            ' TradeConditionFromBinary2010PR3H reads this count and then reads a single order.
            oWriter.Write(1)
            ' This layout holds one order.
            OrderDetailsToBinary2010PR3G(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
            ' Stop data is written only for the same type combination the readers test before
            ' reading stop data.
            StopInfoToBinary(oWriter, tStopInfo, True)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' BinaryWriter.Write(String) throws on Nothing, so a missing rule is stored as an empty
        ' string; the order strings use the same guard.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
        oWriter.Write(oTradeCondition.StopAlwaysActive)
        oWriter.Write(oTradeCondition.SimBasedTesting)
    End Sub

    ''' <summary>
    ''' Writes an order in the layout OrderDetailsFromBinary2010PR3H reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub OrderDetailsToBinary2010PR3G(ByVal oWriter As BinaryWriter, ByVal oTradePlanOrder As ITradePlanOrder)
        ' Begins with OrderClass and LegID, which the PR3G order reader does not read; every later
        ' field sits after them.
        oWriter.Write(CShort(oTradePlanOrder.OrderClass))
        oWriter.Write(CInt(oTradePlanOrder.LegID))
        oWriter.Write(CBool(oTradePlanOrder.OrderSubmitted))
        oWriter.Write(CBool(oTradePlanOrder.OrderFilled))
        oWriter.Write(CBool(oTradePlanOrder.OrderError))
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
        ' An 8-byte 0.0 filler after StopOffset; the PR3H order writer does not write it.
        oWriter.Write(0.0)
        oWriter.Write(oTradePlanOrder.TriggerTime.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedStopPrice))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetUnit))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetUnit))
        ' Two Int16 zeros and an Int32 zero fill the slots between the offset units and
        ' TriggerAtTime.
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(0)
        oWriter.Write(CBool(oTradePlanOrder.TriggerAtTime))
        oWriter.Write(CBool(oTradePlanOrder.AllorNone))
        oWriter.Write(oTradePlanOrder.DateSubmitted.ToOADate)
        oWriter.Write(oTradePlanOrder.DateExecuted.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedPrice))
        oWriter.Write(CDbl(oTradePlanOrder.ExecutedPrice))
    End Sub

    ''' <summary>
    ''' Reads one order in the layout that begins with the status flags. OrderClass and LegID are
    ''' not in this stream and keep whatever a new CTradePlanOrder holds. Several slots are read and
    ''' dropped so that each following field lands where it was written.
    ''' </summary>
    Public Sub OrderDetailsFromBinary2010PR3G(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = oBin.ReadString
        oTradePlanOrder.OrderToken = oBin.ReadString
        oTradePlanOrder.OrderNumber = oBin.ReadString
        oTradePlanOrder.OrderEvent = oBin.ReadInt16
        oTradePlanOrder.OrderAction = oBin.ReadInt16
        oTradePlanOrder.OrderType = oBin.ReadInt16
        oTradePlanOrder.OrderTIF = oBin.ReadInt16
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        ' Dropped Int32 after QuantityPercent.
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        ' Dropped Double after LimitOffset.
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        ' Dropped Double after StopOffset.
        oBin.ReadDouble()
        oTradePlanOrder.TriggerTime = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedStopPrice = oBin.ReadDouble
        oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16
        oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16
        oTradePlanOrder.LimitOffsetDirection = oBin.ReadInt16
        oTradePlanOrder.LimitOffsetUnit = oBin.ReadInt16
        ' Two dropped Int16 slots after LimitOffsetUnit.
        oBin.ReadInt16()
        oBin.ReadInt16()
        oTradePlanOrder.TriggerAtTime = oBin.ReadBoolean
        oTradePlanOrder.AllorNone = oBin.ReadBoolean
        oBin.ReadInt16() 'in case one of the booleans was a triple state
        oBin.ReadInt16() 'in case one of the booleans was a triple state
        oBin.ReadInt16() 'reserved 
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble

        ' Replaces one specific route name with "Default", compared without regard to case; any
        ' other route is kept as read.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then oTradePlanOrder.OrderRoute = "Default"
    End Sub

#End Region

#Region "2010 PR3H"

    ''' <summary>
    ''' Converts the stored template from the 2010 PR3H layout to the next one, which starts with
    ''' two Int16 plan indexes ahead of the template name, then stamps the version.
    ''' </summary>
    Private Sub UpdateTemplate2010PR3H(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByVal sTemplateName As String, ByRef sVersion As String)
        Dim sSQL As String
        Dim rs As dao.Recordset
        Dim oReader As BinaryReader
        Dim oTradePlanTemplateNew As ITradePlanTemplate
        Dim oMemStream As MemoryStream
        Dim oWriter As BinaryWriter

        sVersion = "2010 PR3H"

        'Setup Query to retrieve the binary information
        sSQL = "Select [TradePlanData] From [TemplateData]"

        'Open the recordset
        rs = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        ' As in the PR3G step, only the first row is converted, and an empty table still gets the
        ' version update.
        If rs.EOF = False Then

            'Make a binary reader from the data field
            oReader = ReadBinaryData(rs.Fields("TradePlanData"))

            If oReader Is Nothing = False Then

                oTradePlanTemplateNew = New CTradePlanTemplate
                oTradePlanTemplateNew.LongPlan = New CTradePlan
                oTradePlanTemplateNew.ShortPlan = New CTradePlan

                'Load the new trade plan template from the old binary stream.

                oTradePlanTemplateNew.TemplateName = oReader.ReadString

                'Load long plan
                TradePlanFromBinary2010PR3H("", "", "", "", -1, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplateNew.LongPlan)

                'Load short plan
                TradePlanFromBinary2010PR3H("", "", "", "", -1, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oReader, oTradePlanTemplateNew.ShortPlan)

                'Close reader.
                oReader.Close()

                'Create the new memory stream and update the data.
                oMemStream = New MemoryStream
                ' The two Int16 indexes take 4 bytes at the start of the new blob, before the
                ' template name string.
                oWriter = New BinaryWriter(oMemStream)

                'Write LongPlanIndex
                oWriter.Write(CShort(0)) 'Set to First Idx
                'Write ShortPlanIndex
                oWriter.Write(CShort(0))

                'Write the template name
                oWriter.Write(oTradePlanTemplateNew.TemplateName)

                'Write the long plan
                TradePlanToBinary2010PR3H(oTradePlanTemplateNew.LongPlan, oWriter)

                'Write the short plan
                TradePlanToBinary2010PR3H(oTradePlanTemplateNew.ShortPlan, oWriter)

                'Update the records with the new binary data.
                rs.Edit()
                AppendBinaryData(oMemStream, rs.Fields("TradePlanData"))
                rs.Update()

                'Close writer.
                oWriter.Close()

            End If

        End If

        'Close the recordset
        rs.Close()

        'Update the version
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        ' Reached only if nothing above threw, whether or not a row was converted.
        oDatabase.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' Reads the plan layout that TradePlanToBinary2010PR3G writes, which matches the PR3G plan
    ''' layout field for field; only the step reader it calls differs.
    ''' </summary>
    Friend Sub TradePlanFromBinary2010PR3H(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader, ByRef oTradePlan As ITradePlan)
        Dim i As Integer
        Dim oStep As ITradeStep
        Dim nNumSteps As Integer

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        oTradePlan.TradePlanBase = oReader.ReadString
        ' Filler boolean, written as False by the PR3G plan writer.
        oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean()
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32()
        oTradePlan.PreviousStep = oReader.ReadInt32()
        oTradePlan.InitialQuantity = oReader.ReadSingle()
        ' The 0.0 Double filler the PR3G plan writer puts before the step count.
        oReader.ReadDouble()

        nNumSteps = oReader.ReadInt32()

        For i = 0 To nNumSteps - 1
            oStep = New CTradeStep
            TradeStepFromBinary2010PR3H(oReader, oOTUtility, oStep)
            oTradePlan.AddTradeStep(oStep)
        Next i
    End Sub

    ''' <summary>
    ''' Behaves like the PR3G overload, but serializes with the PR3H plan layout.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3H(ByRef oTradePlan As ITradePlan, ByVal bAppendData As Boolean, ByVal oField As dao.Field)
        Dim oMemStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oMemStream)

        TradePlanToBinary2010PR3H(oTradePlan, oWriter)

        If bAppendData = True Then
            AppendBinaryData(oMemStream, oField)
        End If

        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Writes the plan without the 0.0 Double filler before the step count, so whatever reads this
    ''' output must not expect that slot.
    ''' </summary>
    Friend Sub TradePlanToBinary2010PR3H(ByRef oTradePlan As ITradePlan, ByVal oWriter As BinaryWriter)
        Dim oStep As ITradeStep
        oWriter.Write(oTradePlan.TradePlanBase)
        oWriter.Write(False)
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        ' The count must match the number of steps the loop below writes.
        oWriter.Write(oTradePlan.NumSteps)

        For Each oStep In oTradePlan.Steps
            TradeStepToBinary2010PR3H(oStep, oWriter)
        Next oStep

    End Sub

    ''' <summary>
    ''' The PR3G step writer puts a Single 0 and a False first; both are read and dropped here.
    ''' </summary>
    Private Sub TradeStepFromBinary2010PR3H(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeStep As ITradeStep)
        Dim oCondition As ITradeCondition            'Holds the current condition when re-constructing from binary.
        Dim i, nNumConditions As Integer                'Loop counter and number of condtions.

        'Reconstruct this step from the passed binary data.
        oReader.ReadSingle()        'Was Amount
        oReader.ReadBoolean()       'Was RelativePercent boolean
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

        'Number of conditions for this step.
        nNumConditions = oReader.ReadInt32()

        For i = 0 To nNumConditions - 1
            oCondition = New CTradeCondition
            TradeConditionFromBinary2010PR3H(oReader, oOTUtility, oCondition)
            oTradeStep.AddCondition(oCondition)
        Next
    End Sub

    ''' <summary>
    ''' Starts directly with Started: the 5 filler bytes of the older step layout are gone.
    ''' </summary>
    Private Sub TradeStepToBinary2010PR3H(ByVal oTradeStep As ITradeStep, ByVal oWriter As BinaryWriter)

        Dim oCondition As ITradeCondition

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        ' As in the PR3G writer, this count has to equal the conditions actually written, which
        ' exclude ConditionType 0.
        oWriter.Write(WrittenConditionCount(oTradeStep))
        For Each oCondition In oTradeStep.Conditions
            If oCondition.ConditionType <> 0 Then
                TradeConditionToBinary2010PR3H(oCondition, oWriter)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a condition as TradeConditionToBinary2010PR3G writes it: an 8-byte header, then for
    ''' order types an Int32 order count and one order, then optional stop data and the common tail.
    ''' </summary>
    Private Sub TradeConditionFromBinary2010PR3H(ByVal oReader As BinaryReader, ByVal oOTUtility As IOTUtility, ByRef oTradeCondition As ITradeCondition)

        Dim oStops As SortedList
        Dim i As Integer
        Dim nStrLen, nNumPrms As Integer
        Dim sStr, sSDKStopName As String
        Dim snVal As Single

        oStops = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        'Reconstruct this condition from the passed binary data.
        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16
        ' Int32 filler, written as 0; its value is not used.
        oReader.ReadInt32()

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' The order count is read and not used; a single order follows, matching the count of
            ' 1 the PR3G writer always emits.
            oReader.ReadInt32()
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            ' OrderDetailsFromBinary2010PR3H expects OrderClass and LegID first, as
            ' OrderDetailsToBinary2010PR3G writes them.
            OrderDetailsFromBinary2010PR3H(oReader, oTradeCondition.Orders(0))
        End If

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
                nStrLen = oReader.ReadByte
                sSDKStopName = oReader.ReadChars(nStrLen)
                nNumPrms = oReader.ReadInt32
                If oStops.Contains(sSDKStopName) Then oTradeCondition.Stop = oOTUtility.CreateStop(oStops.Item(sSDKStopName))
                ' Same rule as the PR3G reader: parameters are applied only to a compiled stop;
                ' otherwise the bytes are skipped and the type is narrowed.
                If oTradeCondition.Stop Is Nothing = False AndAlso oTradeCondition.Stop.Compiled Then
                    For i = 0 To nNumPrms - 1
                        nStrLen = oReader.ReadByte
                        sStr = oReader.ReadChars(nStrLen)
                        snVal = oReader.ReadSingle
                        If StrComp(sStr, oTradeCondition.Stop.ParameterName(i), CompareMethod.Text) = 0 Then
                            oTradeCondition.Stop.ParameterValue(i) = snVal
                        End If
                    Next
                    oTradeCondition.Stop.EntryCalcOption = oReader.ReadInt32()
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean()
                    oTradeCondition.Stop.Unit = oReader.ReadInt16
                Else
                    ' enuBoth keeps its order as enuOrder, and a purely virtual condition becomes
                    ' enuUndefined.
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                    End If
                    For i = 0 To nNumPrms - 1
                        nStrLen = oReader.ReadByte
                        sStr = oReader.ReadChars(nStrLen)
                        snVal = oReader.ReadSingle
                    Next i
                    oReader.ReadInt32()
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            End If
        End If

        ' Common tail, read for every condition.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean()
        oTradeCondition.Satisfied = oReader.ReadBoolean()
        oTradeCondition.NextStep = oReader.ReadInt32()
        oTradeCondition.VBARule = oReader.ReadString()
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean
    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2010PR3I reads, the reader of the next upgrade step;
    ''' 2010 PR3K reads conditions the same way, so the 2010 PR3I writer uses it too.
    ''' </summary>
    Private Sub TradeConditionToBinary2010PR3H(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))
        ' Int32 0 keeps the 8-byte header the next reader expects.
        oWriter.Write(0)

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' Unlike the PR3G writer, every order is written after its count, so a condition with
            ' no orders writes a count of 0 and no order data.
            oWriter.Write(oTradeCondition.Orders.Count)
            For Each oOrder As ITradePlanOrder In oTradeCondition.Orders
                OrderDetailsToBinary2010PR3H(oWriter, oOrder)
            Next
        End If

        ' Stop data is written only for virtual or both types whose VirtualType is enuStop,
        ' mirroring the reader's test.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
            StopInfoToBinary(oWriter, tStopInfo, True)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
        oWriter.Write(oTradeCondition.StopAlwaysActive)
        oWriter.Write(oTradeCondition.SimBasedTesting)
    End Sub

    ''' <summary>
    ''' Writes an order in the layout OrderDetailsFromBinary2010PR3I reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub OrderDetailsToBinary2010PR3H(ByVal oWriter As BinaryWriter, ByVal oTradePlanOrder As ITradePlanOrder)
        oWriter.Write(CShort(oTradePlanOrder.OrderClass))
        oWriter.Write(CInt(oTradePlanOrder.LegID))
        oWriter.Write(CBool(oTradePlanOrder.OrderSubmitted))
        oWriter.Write(CBool(oTradePlanOrder.OrderFilled))
        oWriter.Write(CBool(oTradePlanOrder.OrderError))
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
        ' TriggerTime follows StopOffset directly: the 0.0 filler of the PR3G writer is gone.
        oWriter.Write(oTradePlanOrder.TriggerTime.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedStopPrice))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetUnit))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetUnit))
        ' The booleans follow the offset units directly, without the three zero slots of the PR3G
        ' writer.
        oWriter.Write(CBool(oTradePlanOrder.TriggerAtTime))
        oWriter.Write(CBool(oTradePlanOrder.AllorNone))
        oWriter.Write(oTradePlanOrder.DateSubmitted.ToOADate)
        oWriter.Write(oTradePlanOrder.DateExecuted.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedPrice))
        oWriter.Write(CDbl(oTradePlanOrder.ExecutedPrice))
        ' Option fields are appended only for call and put orders, so a reader has to test
        ' OrderClass, which this layout stores first, before reading any further.
        If (oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oTradePlanOrder.OrderClass = IOrder.enuOrderClass.enuPut) Then
            oWriter.Write(CInt(oTradePlanOrder.OptionRoll))
            oWriter.Write(CInt(oTradePlanOrder.OptionExpiration))
            ' Int32 0 written after the roll and expiration values.
            oWriter.Write(0)
            ' The option contract is written only for submitted orders; an unsubmitted option
            ' order ends after the three Int32 fields.
            If oTradePlanOrder.OrderSubmitted Then
                ' A missing contract is replaced by a new COption on the order itself, so the
                ' source order changes as a side effect and ToBinary always has an object to
                ' write.
                If oTradePlanOrder.OptionContract Is Nothing Then oTradePlanOrder.OptionContract = New COption
                oTradePlanOrder.OptionContract.ToBinary(oWriter)
            End If
        End If
    End Sub

#End Region

End Module
