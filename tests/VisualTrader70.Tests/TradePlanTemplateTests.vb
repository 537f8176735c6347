Imports System.IO
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTCore70
Imports VTTradePlanEngine70
Imports Xunit

Public Class TradePlanTemplateTests

    ''' <summary>
    ''' One fixed time fills every date on the plan, steps, conditions and orders, so the saved and
    ''' reloaded templates can compare equal.
    ''' </summary>
    Private Shared ReadOnly mdSaved As Date = #1/4/2010 9:30:00 AM#

    ''' <summary>
    ''' A template kept in a "2010 PR3I" template file (made as the manager's SaveNewTemplate makes
    ''' one) is brought to "2010 PR3L" by UpgradeTemplateDB and reads back through the template's own
    ''' loader equal to the template that was saved.
    ''' </summary>
    <Fact>
    Public Sub TemplateUpgradedFrom2010PR3IReloadsEqual()
        Dim oCore As IOTUtility = New CCoreLib
        ' A new random name per run keeps runs from sharing a file; the Finally block deletes it.
        Dim sPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".ott")
        Dim oTemplate As ITradePlanTemplate = New CTradePlanTemplate
        Dim oLoaded As ITradePlanTemplate = New CTradePlanTemplate
        Dim oDB As DAO.Database
        Dim oRS As DAO.Recordset
        Dim oStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oStream)
        Dim oReader As BinaryReader

        oTemplate.LongPlan = NewPlan(IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell)
        oTemplate.ShortPlan = NewPlan(IOrder.enuOrderAction.enuSellShort, IOrder.enuOrderAction.enuCover)
        oTemplate.TemplateName = "Breakout"
        oTemplate.LongPlan.LongSide = True

        oDB = New DAO.DBEngine().CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        Try
            ' This is the schema the upgrade reads: an IMAGE column for the template blob and a
            ' Version table holding the old version label.
            oDB.Execute("CREATE TABLE [TemplateData] ([TradePlanData] IMAGE)")
            oDB.Execute("CREATE TABLE [Version] ([Number] TEXT(32) NOT NULL)")
            oDB.Execute("INSERT INTO [Version] ([Number]) VALUES('2010 PR3I')")

            ' The blob starts with two Short zeros, then the template name, which BinaryWriter
            ' writes with a length prefix. The long plan and the short plan follow in the 2010
            ' PR3I layout.
            oWriter.Write(CShort(0))
            oWriter.Write(CShort(0))
            oWriter.Write(oTemplate.TemplateName)
            modDBUpdates.TradePlanToBinary2010PR3I(oTemplate.LongPlan, oWriter)
            modDBUpdates.TradePlanToBinary2010PR3I(oTemplate.ShortPlan, oWriter)
            oRS = oDB.OpenRecordset("Select * From [TemplateData]", DAO.RecordsetTypeEnum.dbOpenDynaset)
            oRS.AddNew()
            ' The whole memory stream becomes the single row's TradePlanData.
            CDBUtils.AppendBinaryData(oStream, oRS.Fields("TradePlanData"))
            oRS.Update()
            oRS.Close()

            ' The upgrade rewrites the stored blob and the version label in place in the same
            ' database.
            modDBUpdates.UpgradeTemplateDB(oDB, oCore, "Breakout")

            oRS = oDB.OpenRecordset("Select [Number] From [Version]", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
            Assert.Equal("2010 PR3L", CStr(oRS.Fields("Number").Value))
            oRS.Close()

            oRS = oDB.OpenRecordset("Select [TradePlanData] From [TemplateData]", DAO.RecordsetTypeEnum.dbOpenDynaset)
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))
            ' The loader gets empty identity arguments and enuPeriodInvalid; only what it reads
            ' from the stream is compared.
            oLoaded.FromBinary("", "", "", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodInvalid, 0, "", Nothing, oCore, oReader)
            oReader.Close()
            oRS.Close()
        Finally
            ' Closing and deleting happen even when an assert fails. The asserts after the block
            ' work on oLoaded, which is already in memory.
            oDB.Close()
            File.Delete(sPath)
        End Try

        Assert.Equal(0, oLoaded.CompareTo(oTemplate))
        Assert.Equal("Breakout", oLoaded.LongPlan.TradePlanBase)
        ' ShortPlan(0)(0).Orders(0) is the short plan's step 0, condition 0, first order: the
        ' sell-short entry stop.
        Assert.Equal(IOrder.enuOrderType.enuStopMarket, oLoaded.ShortPlan(0)(0).Orders(0).OrderType)
    End Sub

    ''' <summary>
    ''' A two-step plan: an entry stop order half a point beyond the bar, then a limit exit.
    ''' </summary>
    Private Shared Function NewPlan(ByVal nEntry As IOrder.enuOrderAction, ByVal nExit As IOrder.enuOrderAction) As ITradePlan
        Dim oPlan As ITradePlan = New CTradePlan

        oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuStocksFutures
        oPlan.InitialQuantity = 100
        oPlan.StartDate = mdSaved
        oPlan.CompletedDate = mdSaved
        ' The entry step leads to step 1; the exit step's NextStep is 0.
        oPlan.AddTradeStep(NewStep(nEntry, IOrder.enuOrderType.enuStopMarket, 1))
        oPlan.AddTradeStep(NewStep(nExit, IOrder.enuOrderType.enuLimit, 0))
        Return oPlan
    End Function

    ''' <summary>
    ''' Every order sets both stop and limit offsets, time limit and dates whatever its type, so the
    ''' round trip covers each field of the PR3I layout.
    ''' </summary>
    Private Shared Function NewStep(ByVal nAction As IOrder.enuOrderAction, ByVal nType As IOrder.enuOrderType, ByVal nNextStep As Integer) As ITradeStep
        Dim oStep As ITradeStep = New CTradeStep
        Dim oCondition As ITradeCondition = New CTradeCondition
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder

        oOrder.OrderAction = nAction
        oOrder.OrderType = nType
        oOrder.OrderTIF = IOrder.enuTimeInForce.enuDay
        oOrder.OrderRoute = "Default"
        oOrder.QuantityPercent = 100
        oOrder.TimeLimit = 5
        oOrder.StopOffset = 0.5
        oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitPoints
        ' The stop is half a point above the high. The limit fields below put it 2 percent above
        ' the prior fill.
        oOrder.StopOffsetDirection = IOrder.enuOffsetDirection.enuAboveHigh
        oOrder.LimitOffset = 2
        oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitPercent
        oOrder.LimitOffsetDirection = IOrder.enuOffsetDirection.enuAbovePriorFill
        oOrder.TriggerTime = mdSaved
        oOrder.DateSubmitted = mdSaved
        oOrder.DateExecuted = mdSaved

        oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
        oCondition.VirtualType = ITradeCondition.enuVirtualType.enuNone
        oCondition.NextStep = nNextStep
        oCondition.DateSatisfied = mdSaved
        oCondition.DateModified = mdSaved
        oCondition.Orders.Add(oOrder)

        oStep.StartDate = mdSaved
        oStep.CompletedDate = mdSaved
        oStep.AddCondition(oCondition)
        Return oStep
    End Function

End Class
