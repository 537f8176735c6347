Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTBrokerageUtility70

''' <summary>
''' Asks for an order's symbol, action, type, time in force, quantity and prices. OK closes the
''' dialog only when a symbol is given, the quantity is above zero and the prices the type needs
''' are numbers.
''' </summary>
Public Class frmOrderSetup

    Private ReadOnly manActions() As IOrder.enuOrderAction = {IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuSellShort, IOrder.enuOrderAction.enuCover}
    Private ReadOnly manTypes() As IOrder.enuOrderType = {IOrder.enuOrderType.enuMarket, IOrder.enuOrderType.enuLimit, IOrder.enuOrderType.enuStopMarket, IOrder.enuOrderType.enuStopLimit}
    Private ReadOnly manTIFs() As IOrder.enuTimeInForce = {IOrder.enuTimeInForce.enuDay, IOrder.enuTimeInForce.enuGTC}

    Public Sub New()
        InitializeComponent()
        For Each eAction As IOrder.enuOrderAction In manActions
            cboAction.Items.Add(COrderUtils.OrderActionToString(eAction))
        Next
        For Each eType As IOrder.enuOrderType In manTypes
            cboType.Items.Add(COrderUtils.OrderTypeToString(eType))
        Next
        cboTIF.Items.AddRange(New Object() {TL("Day"), TL("Good Till Cancelled")})
    End Sub

    Protected Overrides Sub TranslateForm()
        lblSymbol.Text = TL("Symbol:")
        lblAction.Text = TL("Action:")
        lblType.Text = TL("Order Type:")
        lblTIF.Text = TL("Time in Force:")
        lblQuantity.Text = TL("Quantity:")
        lblLimitPrice.Text = TL("Limit Price:")
        lblStopPrice.Text = TL("Stop Price:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' Shows oOrder. bEditOrder: an open order is changed, so its symbol and action stay as they
    ''' are; bFixedType: its type stays as it is; bNewOrder: the caption asks to place the order.
    ''' </summary>
    Public Sub Initialize(ByVal oOrder As IOrder, ByVal bEditOrder As Boolean, ByVal bFixedType As Boolean, ByVal bNewOrder As Boolean)
        txtSymbol.Text = oOrder.Symbol
        cboAction.SelectedIndex = Math.Max(Array.IndexOf(manActions, oOrder.OrderAction), 0)
        cboType.SelectedIndex = Math.Max(Array.IndexOf(manTypes, oOrder.OrderType), 0)
        cboTIF.SelectedIndex = Math.Max(Array.IndexOf(manTIFs, oOrder.TimeInForce), 0)
        txtQuantity.Text = CStr(oOrder.Quantity)
        txtLimitPrice.Text = CStr(oOrder.LimitPrice)
        txtStopPrice.Text = CStr(oOrder.StopPrice)
        txtSymbol.Enabled = Not bEditOrder
        cboAction.Enabled = Not bEditOrder
        cboType.Enabled = Not bFixedType
        Me.Text = If(bNewOrder, TL("Place Order"), TL("Edit Order"))
    End Sub

    Public Sub GetValues(ByVal oOrder As IOrder)
        oOrder.Symbol = txtSymbol.Text.Trim
        oOrder.OrderAction = manActions(cboAction.SelectedIndex)
        oOrder.OrderType = manTypes(cboType.SelectedIndex)
        oOrder.TimeInForce = manTIFs(cboTIF.SelectedIndex)
        oOrder.Quantity = CSng(txtQuantity.Text)
        oOrder.LimitPrice = If(txtLimitPrice.Enabled, CDbl(txtLimitPrice.Text), 0)
        oOrder.StopPrice = If(txtStopPrice.Enabled, CDbl(txtStopPrice.Text), 0)
    End Sub

    ''' <summary>
    ''' Only the prices the order type uses can be entered.
    ''' </summary>
    Private Sub cboType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboType.SelectedIndexChanged
        Dim eType As IOrder.enuOrderType = manTypes(cboType.SelectedIndex)

        txtLimitPrice.Enabled = (eType = IOrder.enuOrderType.enuLimit Or eType = IOrder.enuOrderType.enuStopLimit)
        txtStopPrice.Enabled = (eType = IOrder.enuOrderType.enuStopMarket Or eType = IOrder.enuOrderType.enuStopLimit)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim sError As String = String.Empty

        If txtSymbol.Text.Trim.Length = 0 Then
            sError = TL("Enter a symbol.")
        ElseIf Not IsNumeric(txtQuantity.Text) OrElse CSng(txtQuantity.Text) <= 0 Then
            sError = TL("The quantity must be a number above zero.")
        ElseIf (txtLimitPrice.Enabled And Not IsNumeric(txtLimitPrice.Text)) Or (txtStopPrice.Enabled And Not IsNumeric(txtStopPrice.Text)) Then
            sError = TL("Enter the order's prices.")
        End If

        If sError.Length > 0 Then
            MsgBox(sError, MsgBoxStyle.Exclamation, Me.Text)
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

End Class
