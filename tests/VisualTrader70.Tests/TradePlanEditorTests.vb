Imports System.Windows.Forms
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTTradePlanEngine70
Imports VTUtility70
Imports Xunit

Public Class TradePlanEditorTests

    ''' <summary>
    ''' Add Order on a short plan's exit condition that has only a script: the condition gets a
    ''' market order that covers the whole initial quantity, and becomes a script-and-order
    ''' condition.
    ''' </summary>
    <Fact>
    Public Sub AddOrderGivesTheConditionAnExitOfThePlansSide()
        ' The plan is short with 100 shares. Its entry step has one market sell-short order
        ' leading to step 1. Its exit step has a VBA script condition and no order; that is the
        ' case Add Order has to fill in.
        Dim oPlan As ITradePlan = New CTradePlan
        Dim oEntry As ITradeStep = New CTradeStep
        Dim oExit As ITradeStep = New CTradeStep
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder

        modUtilityMain.gbAutoTesting = True
        oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuStocksFutures
        oPlan.LongSide = False
        oPlan.InitialQuantity = 100
        oOrder.OrderAction = IOrder.enuOrderAction.enuSellShort
        oOrder.OrderType = IOrder.enuOrderType.enuMarket
        oCondition = New CTradeCondition
        oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
        oCondition.VirtualType = ITradeCondition.enuVirtualType.enuNone
        oCondition.NextStep = 1
        oCondition.Orders.Add(oOrder)
        oEntry.AddCondition(oCondition)
        oCondition = New CTradeCondition
        oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual
        oCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA
        oCondition.VBARule = "Close > Open"
        oExit.AddCondition(oCondition)
        oPlan.AddTradeStep(oEntry)
        oPlan.AddTradeStep(oExit)

        ' The editor sits in a form that is shown, so its controls exist before the click.
        ' Disposing the form at End Using does not undo what the click wrote into oCondition.
        Using frmHost As New Form
            Dim ctlEditor As New ctlTradePlanEditor
            ctlEditor.Dock = DockStyle.Fill
            frmHost.Controls.Add(ctlEditor)
            frmHost.Show()
            ctlEditor.Initialize(COrderUtils.GetBaseOrderSupport(), New SortedList, 10.0#, Nothing)
            ctlEditor.EditTradePlan(oPlan, 1, 0, False, False)
            ' The Orders tab is selected first. PerformClick raises Click only when the button can
            ' be selected, that is, when it is visible and enabled.
            ctlEditor.tabCondition.SelectedTab = ctlEditor.tpOrders

            ctlEditor.cmdOrderAdd.PerformClick()
        End Using

        ' oCondition still refers to the exit condition built last, so these asserts read what the
        ' click added to it.
        Assert.Equal(1, oCondition.Orders.Count)
        ' Cover is the closing action for a short plan. A QuantityPercent of 100 takes the whole
        ' initial quantity of 100.
        Assert.Equal(IOrder.enuOrderAction.enuCover, oCondition.Orders(0).OrderAction)
        Assert.Equal(IOrder.enuOrderType.enuMarket, oCondition.Orders(0).OrderType)
        Assert.Equal(100.0!, oCondition.Orders(0).QuantityPercent)
        ' The condition started as virtual only. Adding the order turns it into enuBoth: script
        ' and order together.
        Assert.Equal(ITradeCondition.enuConditionType.enuBoth, oCondition.ConditionType)
    End Sub

End Class
