' Reads trade plans stored as binary blobs in two record layouts and rebuilds each one as a plan
' holding steps, each step holding conditions, and each condition holding an order and/or a stop.
' It then writes them back in the layouts the next upgrade step reads. One BinaryReader or
' BinaryWriter is passed down from plan to step to condition to order, so every reader must
' consume exactly the fields its layout holds, in order, or every later field is misread. The PR3K
' stop block differs from the PR3I one by an extra Int32 entry-calculation option, and the PR3K
' condition writer adds a trailing SimBasedTesting flag. UpdateTemplate2007PR3K is the entry point
' here: it rewrites the template blob and then stamps the database version.
Option Compare Text

Imports System.IO
Imports System.Math

Imports VB = Microsoft.VisualBasic

Imports VTBase70
Imports enuConditionType = VTBase70.ITradeCondition.enuConditionType
Imports enuVirtualType = VTBase70.ITradeCondition.enuVirtualType
Imports VTBrokerageUtility70
Imports VTVBA70
Imports VTCore70
Imports VTUtility70

Partial Module modDBUpdates

#Region "2007 PR3I Update Functions"

    ''' <summary>
    ''' Account, symbol, periodicity and compression are not in the blob; they come from the caller
    ''' and are set before any read. The header is then read in the exact order
    ''' TradePlanToBinary2007PR3I writes it, followed by a step count and that many steps. On return
    ''' the reader sits just past the last step, so a second plan can be read straight after it, as
    ''' the template update does with the long and short plans.
    ''' </summary>
    Friend Sub TradePlanFromBinary2007PR3I(ByVal sAccountName As String, _
                                           ByVal sSymbol As String, _
                                           ByVal sCountry As String, _
                                           ByVal sExchange As String, _
                                           ByVal nSymbolType As enuSymbolType, _
                                           ByVal nPeriodicity As enuPeriodicity, _
                                           ByVal nCompression As Short, _
                                           ByVal oOTUtility As IOTUtility, _
                                           ByVal oReader As BinaryReader, _
                                           ByRef oTradePlan As ITradePlan)

        Dim nStepCount As Integer
        Dim oTradeStep As ITradeStep
        Dim dVersion As Double
        Dim nIndex As Integer

        oTradePlan.AccountName = sAccountName

        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        oTradePlan.TradePlanBase = oReader.ReadString
        ' The Boolean after the base name is read and dropped; the writer always puts False in
        ' this slot.
        Call oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        ' Dates are stored as OLE Automation doubles, so a stored 0 becomes midnight on 30
        ' December 1899 rather than an empty date.
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        ' Read only to keep the stream aligned; the value is not used, and the writer stores 0
        ' here.
        dVersion = oReader.ReadDouble ' For future expansion...

        nStepCount = oReader.ReadInt32
        ' A count of 0 or less makes the range 0 To -1 or lower, so no step is read and the plan
        ' stays empty.
        For nIndex = 0 To nStepCount - 1
            oTradeStep = New CTradeStep

            ' Each step is read into a fresh CTradeStep, so its condition list starts empty before
            ' the step reader fills it.
            Call TradeStepFromBinary2007PR3I(oReader, oOTUtility, oTradeStep)

            oTradePlan.AddTradeStep(oTradeStep)
        Next

    End Sub

    ''' <summary>
    ''' Serialises the plan into memory and only then copies the bytes into the DAO field. When
    ''' bAppendData is False the bytes are built and thrown away.
    ''' </summary>
    Friend Sub TradePlanToBinary2007PR3I(ByRef oTradePlan As ITradePlan, _
                                         ByVal bAppendData As Boolean, _
                                         ByVal oField As DAO.Field)

        Dim oStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oStream)

        Call TradePlanToBinary2007PR3I(oTradePlan, oWriter)

        ' The append has to happen before Close below, because closing a BinaryWriter also closes
        ' the MemoryStream it wraps.
        If bAppendData Then CDBUtils.AppendBinaryData(oStream, oField)

        oWriter.Close()

    End Sub

    ''' <summary>
    ''' Writes the header in the same field order TradePlanFromBinary2007PR3I reads, then the step
    ''' count, then each step. NumSteps must equal the number of items Steps enumerates, or a reader
    ''' loops the wrong number of times.
    ''' </summary>
    Friend Sub TradePlanToBinary2007PR3I(ByRef oTradePlan As ITradePlan, _
                                         ByVal oWriter As BinaryWriter)

        Dim oTradeStep As ITradeStep

        oWriter.Write(oTradePlan.TradePlanBase)
        ' Filler for the Boolean the reader discards after the base name.
        oWriter.Write(False)
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        ' Version slot, always written as 0.
        oWriter.Write(CDbl(0))
        oWriter.Write(oTradePlan.NumSteps)
        For Each oTradeStep In oTradePlan.Steps
            Call TradeStepToBinary2007PR3I(oTradeStep, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Reads one step in the order TradeStepToBinary2007PR3I writes it: two discarded fields, the
    ''' state flags and dates, a version double, then a condition count and that many conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary2007PR3I(ByVal oReader As BinaryReader, _
                                            ByVal oOTUtility As IOTUtility, _
                                            ByRef oTradeStep As ITradeStep)

        Dim dVersion As Double
        Dim nIndex As Integer
        Dim nCondCount As Integer
        Dim oTradeCond As ITradeCondition

        ' Quantity and the automated flag are read only to advance the stream; the step object
        ' gets neither value.
        Call oReader.ReadSingle() ' TradeStep.quantity
        Call oReader.ReadBoolean() ' TradeStep.automatedTrading

        oTradeStep.Started = oReader.ReadBoolean()
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble())
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble())

        ' Read to stay aligned; the value is never used.
        dVersion = oReader.ReadDouble()

        nCondCount = oReader.ReadInt32()
        ' Each condition is read into a new CTradeCondition, which the condition reader relies on
        ' when it adds the first order and then uses index 0.
        For nIndex = 0 To nCondCount - 1
            oTradeCond = New CTradeCondition

            Call TradeConditionFromBinary2007PR3I(oReader, oOTUtility, oTradeCond)

            oTradeStep.AddCondition(oTradeCond)
        Next

    End Sub

    ''' <summary>
    ''' Writes one step. Conditions left undefined are skipped, so one the reader downgraded because
    ''' its stop could not be built is dropped from the rewritten blob.
    ''' </summary>
    Private Sub TradeStepToBinary2007PR3I(ByVal oTradeStep As ITradeStep, _
                                          ByVal oWriter As BinaryWriter)

        Dim oTradeCond As ITradeCondition

        ' Zero and False fill the two slots the step reader discards.
        oWriter.Write(CSng(0)) 'Trade.quantity
        oWriter.Write(False) 'Trade.automatedTrading
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        oWriter.Write(CDbl(0)) ' version placeholder, which the next step reader skips
        ' The count written here has to equal the number of conditions the loop below emits,
        ' because the reader reads exactly that many; the loop skips every condition whose type is
        ' undefined.
        oWriter.Write(WrittenConditionCount(oTradeStep))
        For Each oTradeCond In oTradeStep.Conditions
            If oTradeCond.ConditionType = enuConditionType.enuUndefined Then Continue For

            Call TradeConditionToBinary2007PR3I(oTradeCond, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Reads one condition in three parts: the type header, an optional order block and stop block
    ''' chosen by the type, and a fixed tail that every condition has. When the stop cannot be
    ''' rebuilt, the stop bytes are still consumed so the tail that follows lines up.
    ''' </summary>
    Private Sub TradeConditionFromBinary2007PR3I(ByVal oReader As BinaryReader, _
                                                ByVal oOTUtility As IOTUtility, _
                                                ByRef oTradeCondition As ITradeCondition)

        Dim nValue As Single
        Dim nIndex As Integer
        Dim nStringLen As Integer
        Dim nParamCount As Integer
        Dim sTokenn As String
        Dim sParamName As String

        Dim oSDKPrefToken As SortedList

        ' The stops collection maps a stored stop token to the value CreateStop needs; it is
        ' fetched again for each condition read.
        oSDKPrefToken = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        ' Both types are stored as Int16 and cast straight to the enums, so a stored value outside
        ' the enum is kept as an unnamed value and not rejected.
        oTradeCondition.ConditionType = DirectCast(CInt(oReader.ReadInt16), enuConditionType)
        oTradeCondition.VirtualType = DirectCast(CInt(oReader.ReadInt16), enuVirtualType)
        ' The expiration flag is read and dropped.
        Call oReader.ReadBoolean() 'expirationRequired

        ' Order and Both conditions carry exactly one order block, and it comes before any stop
        ' block. Orders(0) is the order just added only because the condition arrives with an
        ' empty order list.
        If oTradeCondition.ConditionType = enuConditionType.enuOrder Or _
            oTradeCondition.ConditionType = enuConditionType.enuBoth Then

            oTradeCondition.Orders.Add(New CTradePlanOrder)
            Call OrderDetailsFromBinary2007PR3I(oReader, oTradeCondition.Orders(0))
        End If

        ' The stop block exists only for Virtual or Both conditions whose virtual type is Stop; a
        ' Virtual condition of any other virtual type goes straight to the tail.
        If (oTradeCondition.ConditionType = enuConditionType.enuVirtual Or _
            oTradeCondition.ConditionType = enuConditionType.enuBoth) AndAlso _
            oTradeCondition.VirtualType = enuVirtualType.enuStop Then

            ' Names use a one-byte length prefix followed by that many characters, so a name can
            ' be at most 255 characters long.
            nStringLen = oReader.ReadByte
            sTokenn = New String(oReader.ReadChars(nStringLen))
            ' The parameter count is read before deciding whether the stop exists, so that the
            ' loop in either branch below can consume the parameters.
            nParamCount = oReader.ReadInt32()

            ' When the token is not in the collection, Stop is not assigned and stays Nothing on a
            ' fresh condition, which sends the read into the fallback branch.
            If oSDKPrefToken.ContainsKey(sTokenn) Then
                oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oSDKPrefToken(sTokenn)))
            End If

            If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled() Then
                For nIndex = 0 To nParamCount - 1
                    nStringLen = oReader.ReadByte
                    sParamName = New String(oReader.ReadChars(nStringLen))
                    nValue = oReader.ReadSingle()
                    ' Values are matched by position and by name, ignoring case. For example, a
                    ' stored "Period" at index 0 is applied only if the stop's parameter 0 is also
                    ' named "Period"; otherwise the value is read and lost.
                    If StrComp(sParamName, oTradeCondition.Stop.ParameterName(nIndex), vbTextCompare) = 0 Then
                        oTradeCondition.Stop.ParameterValue(nIndex) = nValue
                    End If
                Next
                ' The close-price flag and unit follow the parameters; here they are applied to
                ' the rebuilt stop.
                oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                oTradeCondition.Stop.Unit = DirectCast(CInt(oReader.ReadInt16), enuPriceUnit) ' PriceUnit
            Else
                ' Without a usable stop the condition is downgraded: Both becomes Order, so it
                ' keeps its order, and Virtual becomes Undefined, which makes the step writer
                ' leave it out.
                oTradeCondition.Stop = Nothing
                If oTradeCondition.ConditionType = enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = enuConditionType.enuUndefined
                End If
                ' The parameter triples are still read, here with nothing done with them, so the
                ' stream stays aligned; a count of 3 consumes three name-and-value pairs.
                For nIndex = 0 To nParamCount - 1
                    nStringLen = oReader.ReadByte
                    sParamName = New String(oReader.ReadChars(nStringLen))
                    nValue = oReader.ReadSingle()
                Next
                ' These are the same Boolean and Int16 the compiled branch reads as the
                ' close-price flag and unit, read here only to skip them.
                Call oReader.ReadBoolean()
                Call oReader.ReadInt16()
            End If
        End If

        ' The tail is read for every condition type, after any order or stop block.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        ' The rule text uses the BinaryReader length-prefixed string format, which matches the
        ' Write(String) call in the condition writers.
        oTradeCondition.VBARule = oReader.ReadString
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean

    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2007PR3K reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary2007PR3I(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        ' The stop details are captured from StopInfo before anything is written, and passed whole
        ' to StopInfoToBinary.
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))
        ' Filler for the expiration flag the reader discards.
        oWriter.Write(False)

        ' When an Order or Both condition has no orders, a new default order is written so the
        ' reader still finds the order block it expects for that type.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary2007PR3E(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        ' The stop block is written under the same type test the reader uses, so both sides agree
        ' on whether it is present.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
            StopInfoToBinary(oWriter, tStopInfo, True)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
        ' A rule of Nothing is written as an empty string, because BinaryWriter.Write(String)
        ' throws on Nothing.
        oWriter.Write(If(oTradeCondition.VBARule, String.Empty))
        oWriter.Write(oTradeCondition.StopAlwaysActive)
    End Sub

    ''' <summary>
    ''' Reads the fixed order block field by field. Several Int32, Double and Int16 slots are read
    ''' and dropped only to advance the stream, so their count and sizes must match the stored
    ''' layout exactly.
    ''' </summary>
    Public Sub OrderDetailsFromBinary2007PR3I(ByVal oBin As BinaryReader, _
                                              ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = DirectCast(CInt(oBin.ReadInt16), IOrder.enuTimeInForce)
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        ' The Int32 here, and the three doubles after StopOffset, are read only to skip them.
        Call oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        Call oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        Call oBin.ReadDouble()
        Call oBin.ReadDouble()
        Call oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetUnit)
        oTradePlanOrder.LimitOffsetDirection = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetDirection)
        oTradePlanOrder.LimitOffsetUnit = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetUnit)
        ' Six Int16 slots, twelve bytes in all, are skipped before the submit and execute dates.
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble

        ' A stored route equal to this one literal name, in any letter case, is replaced with
        ' "Default" after the order is loaded.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", vbTextCompare) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If

    End Sub

#End Region

#Region "2007 PR3K Update Functions"

    ''' <summary>
    ''' Rewrites the stored template blob from the PR3K layout into the layout
    ''' TradePlanToBinary2007PR3K produces, then stamps the database version. sVersion is ByRef, so
    ''' the caller receives the new version string.
    ''' </summary>
    Private Sub UpdateTemplate2007PR3K(ByVal oDatabase As DAO.Database, _
                                       ByVal oOTUtility As IOTUtility, _
                                       ByVal sTemplateName As String, _
                                       ByRef sVersion As String)

        Dim oBin As BinaryReader
        Dim oRs As DAO.Recordset
        Dim oStream As MemoryStream
        Dim oTradePlanTemplate As ITradePlanTemplate
        Dim oWriter As BinaryWriter
        Dim sSQL As String

        sVersion = "2007 PR3K"

        '*** TEMPLATES ***
        sSQL = "Select [TradePlanData] From [TemplateData]"
        ' A dynaset is opened so that the row can be edited in place further down.
        oRs = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' Only the row the recordset is positioned on after opening is rewritten. With no rows,
        ' nothing is rewritten, but the version is still updated below.
        If Not oRs.EOF Then
            oBin = CDBUtils.ReadBinaryData(oRs.Fields("TradePlanData"))
            ' ReadBinaryData returns Nothing for a NULL field, which skips the rewrite for this
            ' row.
            If Not oBin Is Nothing Then ' not NULL
                'output data format for TradePlanTemplates: 
                'template.name, long tradeplan, short tradeplan
                oTradePlanTemplate = New CTradePlanTemplate
                oTradePlanTemplate.LongPlan = New CTradePlan
                oTradePlanTemplate.ShortPlan = New CTradePlan
                ' The blob holds the template name, then the long plan, then the short plan, read
                ' back to back from one reader and written back in the same order.
                oTradePlanTemplate.TemplateName = oBin.ReadString
                ' Templates have no account or symbol, so empty strings, -1 and an invalid
                ' periodicity fill the context fields.
                Call TradePlanFromBinary2007PR3K("", "", "", "", -1, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oBin, oTradePlanTemplate.LongPlan)
                Call TradePlanFromBinary2007PR3K("", "", "", "", -1, enuPeriodicity.enuPeriodInvalid, 0, oOTUtility, oBin, oTradePlanTemplate.ShortPlan)
                ' The reader is closed before the new bytes are built; the parsed objects now hold
                ' all the data.
                oBin.Close()

                oStream = New MemoryStream
                oWriter = New BinaryWriter(oStream)
                oWriter.Write(oTradePlanTemplate.TemplateName)
                Call TradePlanToBinary2007PR3K(oTradePlanTemplate.LongPlan, oWriter)
                Call TradePlanToBinary2007PR3K(oTradePlanTemplate.ShortPlan, oWriter)

                ' Edit must come before the new bytes are appended and Update after, so the new
                ' blob is committed to the row.
                oRs.Edit()
                Call CDBUtils.AppendBinaryData(oStream, oRs.Fields("TradePlanData"))
                oRs.Update()
                ' The writer is closed only after the update, since closing it also closes the
                ' stream the bytes were copied from.
                oWriter.Close()
            End If
        End If
        oRs.Close()

        '*** UPDATE DATABASE VERSION ***
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        ' The statement has no WHERE clause, so every row of the Version table gets the new
        ' number.
        oDatabase.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' Reads the same plan header as the PR3I reader and differs only in passing each step to the
    ''' PR3K step reader; the reader ends just past the last step.
    ''' </summary>
    Friend Sub TradePlanFromBinary2007PR3K(ByVal sAccountName As String, _
                                           ByVal sSymbol As String, _
                                           ByVal sCountry As String, _
                                           ByVal sExchange As String, _
                                           ByVal nSymbolType As enuSymbolType, _
                                           ByVal nPeriodicity As enuPeriodicity, _
                                           ByVal nCompression As Short, _
                                           ByVal oOTUtility As IOTUtility, _
                                           ByVal oReader As BinaryReader, _
                                           ByRef oTradePlan As ITradePlan)

        Dim nStepCount As Integer
        Dim oTradeStep As ITradeStep
        Dim dVersion As Double
        Dim nIndex As Integer

        oTradePlan.AccountName = sAccountName

        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        oTradePlan.TradePlanBase = oReader.ReadString
        Call oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        dVersion = oReader.ReadDouble ' For future expansion...

        nStepCount = oReader.ReadInt32
        For nIndex = 0 To nStepCount - 1
            oTradeStep = New CTradeStep

            Call TradeStepFromBinary2007PR3K(oReader, oOTUtility, oTradeStep)

            oTradePlan.AddTradeStep(oTradeStep)
        Next

    End Sub

    ''' <summary>
    ''' Builds the blob in memory and appends it to the field only when bAppendData is True; the
    ''' append must come before Close, which also closes the stream.
    ''' </summary>
    Friend Sub TradePlanToBinary2007PR3K(ByRef oTradePlan As ITradePlan, _
                                         ByVal bAppendData As Boolean, _
                                         ByVal oField As DAO.Field)

        Dim oStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oStream)

        Call TradePlanToBinary2007PR3K(oTradePlan, oWriter)

        If bAppendData Then CDBUtils.AppendBinaryData(oStream, oField)

        oWriter.Close()

    End Sub

    ''' <summary>
    ''' Writes the plan header, step count and steps in the same order as the PR3I writer, but each
    ''' step uses the PR3K step writer.
    ''' </summary>
    Friend Sub TradePlanToBinary2007PR3K(ByRef oTradePlan As ITradePlan, _
                                         ByVal oWriter As BinaryWriter)

        Dim oTradeStep As ITradeStep

        oWriter.Write(oTradePlan.TradePlanBase)
        oWriter.Write(False)
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate)
        oWriter.Write(oTradePlan.CompletedDate.ToOADate)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        oWriter.Write(CDbl(0))
        oWriter.Write(oTradePlan.NumSteps)
        For Each oTradeStep In oTradePlan.Steps
            Call TradeStepToBinary2007PR3K(oTradeStep, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Reads one PR3K step. Its layout matches the PR3I step: two discarded fields, flags, dates,
    ''' an unused version double, then the conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary2007PR3K(ByVal oReader As BinaryReader, _
                                            ByVal oOTUtility As IOTUtility, _
                                            ByRef oTradeStep As ITradeStep)

        Dim dVersion As Double
        Dim nIndex As Integer
        Dim nCondCount As Integer
        Dim oTradeCond As ITradeCondition

        Call oReader.ReadSingle() ' TradeStep.quantity
        Call oReader.ReadBoolean() ' TradeStep.automatedTrading

        oTradeStep.Started = oReader.ReadBoolean()
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble())
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble())

        dVersion = oReader.ReadDouble()

        nCondCount = oReader.ReadInt32()
        For nIndex = 0 To nCondCount - 1
            oTradeCond = New CTradeCondition

            Call TradeConditionFromBinary2007PR3K(oReader, oOTUtility, oTradeCond)

            oTradeStep.AddCondition(oTradeCond)
        Next

    End Sub

    ''' <summary>
    ''' Writes one step for the next reader. Unlike the PR3I step writer, it writes no version
    ''' double after the completion date; the condition count comes straight after it.
    ''' </summary>
    Private Sub TradeStepToBinary2007PR3K(ByVal oTradeStep As ITradeStep, _
                                          ByVal oWriter As BinaryWriter)

        Dim oTradeCond As ITradeCondition

        oWriter.Write(CSng(0)) 'Trade.quantity
        oWriter.Write(False) 'Trade.automatedTrading
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        ' This count must equal the number of conditions the loop emits, because undefined ones
        ' are skipped below.
        oWriter.Write(WrittenConditionCount(oTradeStep))
        For Each oTradeCond In oTradeStep.Conditions
            If oTradeCond.ConditionType = enuConditionType.enuUndefined Then Continue For

            Call TradeConditionToBinary2007PR3K(oTradeCond, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Reads one PR3K condition. The layout is the PR3I one plus an Int32 entry-calculation option
    ''' between the stop parameters and the close-price flag, so a missing or extra read here shifts
    ''' every later field.
    ''' </summary>
    Private Sub TradeConditionFromBinary2007PR3K(ByVal oReader As BinaryReader, _
                                                  ByVal oOTUtility As IOTUtility, _
                                                  ByRef oTradeCondition As ITradeCondition)

        Dim nValue As Single
        Dim nIndex As Integer
        Dim nStringLen As Integer
        Dim nParamCount As Integer
        Dim sTokenn As String
        Dim sParamName As String

        Dim oSDKPrefToken As SortedList

        oSDKPrefToken = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        oTradeCondition.ConditionType = DirectCast(CInt(oReader.ReadInt16), enuConditionType)
        oTradeCondition.VirtualType = DirectCast(CInt(oReader.ReadInt16), enuVirtualType)
        Call oReader.ReadBoolean() 'expirationRequired

        If oTradeCondition.ConditionType = enuConditionType.enuOrder Or _
            oTradeCondition.ConditionType = enuConditionType.enuBoth Then

            oTradeCondition.Orders.Add(New CTradePlanOrder)
            Call OrderDetailsFromBinary2007PR3K(oReader, oTradeCondition.Orders(0))
        End If

        If (oTradeCondition.ConditionType = enuConditionType.enuVirtual Or _
            oTradeCondition.ConditionType = enuConditionType.enuBoth) AndAlso _
            oTradeCondition.VirtualType = enuVirtualType.enuStop Then

            nStringLen = oReader.ReadByte
            sTokenn = New String(oReader.ReadChars(nStringLen))
            nParamCount = oReader.ReadInt32()

            ' An unknown token leaves Stop as Nothing, which leads to the downgrade in the else
            ' branch.
            If oSDKPrefToken.ContainsKey(sTokenn) Then
                oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oSDKPrefToken(sTokenn)))
            End If

            If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled() Then
                For nIndex = 0 To nParamCount - 1
                    nStringLen = oReader.ReadByte
                    sParamName = New String(oReader.ReadChars(nStringLen))
                    nValue = oReader.ReadSingle()
                    ' A stored value is applied only when its name matches, ignoring case, the
                    ' stop's parameter name at the same index.
                    If StrComp(sParamName, oTradeCondition.Stop.ParameterName(nIndex), vbTextCompare) = 0 Then
                        oTradeCondition.Stop.ParameterValue(nIndex) = nValue
                    End If
                Next
                ' The stored Int32 is converted straight to the stops enum, without checking its
                ' range.
                oTradeCondition.Stop.EntryCalcOption = CType(oReader.ReadInt32(), INSStops.enuEntryCalcOptions)
                oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                oTradeCondition.Stop.Unit = DirectCast(CInt(oReader.ReadInt16), enuPriceUnit) ' PriceUnit
            Else
                ' Both is downgraded to Order and Virtual to Undefined; the step writer later
                ' skips Undefined conditions.
                oTradeCondition.Stop = Nothing
                If oTradeCondition.ConditionType = enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = enuConditionType.enuUndefined
                End If
                ' The parameters are consumed even though the stop is missing, so the tail still
                ' lines up.
                For nIndex = 0 To nParamCount - 1
                    nStringLen = oReader.ReadByte
                    sParamName = New String(oReader.ReadChars(nStringLen))
                    nValue = oReader.ReadSingle()
                Next
                ' Skips the entry option, close-price flag and unit, which match the three reads
                ' of the compiled branch in size.
                Call oReader.ReadInt32()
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
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean

    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary2010PR3G reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary2007PR3K(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        ' The stop details are taken from StopInfo once and passed whole to StopInfoToBinary.
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))
        oWriter.Write(False)

        ' Order and Both conditions get exactly one order block; an empty order list is written as
        ' a new default order.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary2007PR3K(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        ' The stop block is written only for Virtual or Both conditions of virtual type Stop, the
        ' same test the readers use.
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
        ' This trailing flag is an addition to the PR3I tail, so the reader of this layout must
        ' read one more Boolean per condition.
        oWriter.Write(oTradeCondition.SimBasedTesting)
    End Sub

    ''' <summary>
    ''' Writes an order in the layout OrderDetailsFromBinary2010PR3G reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub OrderDetailsToBinary2007PR3K(ByVal oWriter As BinaryWriter, ByVal oTradePlanOrder As ITradePlanOrder)
        ' Writes the order in a fixed layout. Slots the PR3K reader drops carry data here: after
        ' StopOffset come a zero double, the trigger time and the submitted stop price. The four
        ' offset shorts are followed by two zero Int16s, the two trigger and all-or-none flags,
        ' and three zero Int16s.
        oWriter.Write(CBool(oTradePlanOrder.OrderSubmitted))
        oWriter.Write(CBool(oTradePlanOrder.OrderFilled))
        oWriter.Write(CBool(oTradePlanOrder.OrderError))
        ' Nothing strings are written as empty, since Write(String) rejects Nothing.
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
        ' The literal 0 is an Integer, so four bytes are written, while 0.0 below is a Double and
        ' writes eight; the slot sizes depend on these literal types.
        oWriter.Write(0)
        oWriter.Write(CDbl(oTradePlanOrder.LimitOffset))
        oWriter.Write(0.0)
        oWriter.Write(CDbl(oTradePlanOrder.StopOffset))
        oWriter.Write(0.0)
        oWriter.Write(oTradePlanOrder.TriggerTime.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedStopPrice))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetUnit))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.LimitOffsetUnit))
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(CBool(oTradePlanOrder.TriggerAtTime))
        oWriter.Write(CBool(oTradePlanOrder.AllorNone))
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        oWriter.Write(CShort(0))
        ' The dates are written as OLE Automation doubles, matching the FromOADate calls in the
        ' readers.
        oWriter.Write(oTradePlanOrder.DateSubmitted.ToOADate)
        oWriter.Write(oTradePlanOrder.DateExecuted.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedPrice))
        oWriter.Write(CDbl(oTradePlanOrder.ExecutedPrice))
    End Sub

    ''' <summary>
    ''' Reads the order block exactly as the PR3I order reader does, skipping the same Int32, three
    ''' doubles and six Int16 slots.
    ''' </summary>
    Public Sub OrderDetailsFromBinary2007PR3K(ByVal oBin As BinaryReader, _
                                              ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = DirectCast(CInt(oBin.ReadInt16), IOrder.enuTimeInForce)
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        Call oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        Call oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        Call oBin.ReadDouble()
        Call oBin.ReadDouble()
        Call oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetUnit)
        oTradePlanOrder.LimitOffsetDirection = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetDirection)
        oTradePlanOrder.LimitOffsetUnit = DirectCast(CInt(oBin.ReadInt16), IOrder.enuOffsetUnit)
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        Call oBin.ReadInt16()
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble

        ' A stored route equal to this literal name, in any case, is replaced with "Default".
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", vbTextCompare) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If

    End Sub

#End Region

End Module
