' Dialog that edits a single trade plan order. The caller runs Initialize with the order support
' object, the data source and the template target, then SetValues to load an order into the
' controls, then shows the form and, after an OK result, calls GetValues to write the edited
' fields back. The class, type, action and time-in-force combos are filled from arrays, and their
' selected indexes are later mapped back into arrays of the same shape. Changing the class or type
' fires handlers that refill dependent lists, enable price fields and update the symbol label. The
' chosen option contract sits in one field read by the chain button, the class handler, validation
' and GetValues.
Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70

Public Class frmOrderEditor
    Inherits VTBase70.frmBase

    ''' <summary>
    ''' Holds one entry per item of cmbOrderClasses, in the same order, so a combo index is used
    ''' directly as an index into this list.
    ''' </summary>
    Private mlistOrderClasses As New List(Of IOrderClassInfo)
    Private moOrderSupport As IOrderSupport
    ''' <summary>
    ''' Option contract picked in the chain dialog or loaded by SetValues. The class handler clears
    ''' it when its call or put side no longer matches the selected class, and ValidateInput refuses
    ''' a non-leg option class without it.
    ''' </summary>
    Private moOptionContract As IOption
    Private moDP As CNSDPBase
    ''' <summary>
    ''' True only for an options template target. SetValues uses it to decide whether the option
    ''' chain button may be enabled.
    ''' </summary>
    Private mbSupportOption As Boolean

    ''' <summary>
    ''' Sets the translated captions of the fixed labels and buttons. The lblSymbol text and the
    ''' combo contents are set by other methods.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Order Editor")
        Me.fraDetails.Text = TL("Order Details")
        Me.lblSecurity.Text = TL("Security:")
        Me.lblSymbolLabel.Text = TL("Symbol:")
        Me.lblOrder.Text = TL("Order:")
        Me.lblType.Text = TL("Type")
        Me.lblStop.Text = TL("Stop Price:")
        Me.lblLimitPrice.Text = TL("Limit Price:")
        Me.lblTIF.Text = TL("Time in Force:")
        Me.lblQuantity.Text = TL("Quantity:")
        Me.cmdCancel.Text = TL("&Cancel")
        Me.cmdSave.Text = TL("&OK")

    End Sub

    Private Sub cmdOptionChain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOptionChain.Click
        Const sPROC As String = "cmdOptionChain_Click"
        Dim sCookie As String = String.Empty
        Try
            Dim oDlg As New frmOptionChain
            Dim nCurrRec As Integer
            Dim bSuccess As Boolean
            Dim oContract As IOptionContract
            Dim dlgRes As System.Windows.Forms.DialogResult
            Dim l As Integer

            ' A negative last record means there is no bar to build a chain from, so the dialog is
            ' never shown.
            nCurrRec = CTradePlanUtils.GetLastRec(moDP)
            If (nCurrRec < 0) Then Exit Sub

            ' The dialog is disposed here because exiting skips the Dispose call further down.
            If Not oDlg.Initialize(moDP, nCurrRec, True, Me) Then oDlg.Dispose() : Exit Sub

            dlgRes = oDlg.ShowDialog(Me)
            If (dlgRes = System.Windows.Forms.DialogResult.OK) Then
                ' Only the returned contract is used; the other outputs are discarded.
                oContract = oDlg.GetValue(l, l, bSuccess, l)
                If Not (oContract Is Nothing) Then
                    ' The contract is stored before the class index changes because setting
                    ' SelectedIndex fires cmbOrderClasses_SelectedIndexChanged. That handler keeps
                    ' the contract only if its call or put side matches the new class and
                    ' otherwise clears it to Nothing.
                    Me.moOptionContract = oContract.Contract()
                    If (Me.moOptionContract.Call) Then
                        ' Indexes 1 and 2 are taken as the call and put entries of the class list.
                        Me.cmbOrderClasses.SelectedIndex = 1
                    Else
                        Me.cmbOrderClasses.SelectedIndex = 2
                    End If
                    ' The label is written again after the handler because, if the index was
                    ' already 1 or 2, setting it raises no change event and the handler never
                    ' runs.
                    Me.lblSymbol.Text = OptionContractDescriptionShort(Me.moOptionContract.Symbol, False)
                End If
            End If

            oDlg.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        Const sPROC As String = "cmdSave_Click"
        Dim sCookie As String = String.Empty

        Try

            ' A failed check shows its own message box and leaves the dialog open. Setting
            ' DialogResult on the modal form closes it with OK.
            If (ValidateInput() = False) Then Exit Sub

            Me.DialogResult = DialogResult.OK

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Const sPROC As String = "cmdCancel_Click"
        Dim sCookie As String = String.Empty

        Try

            ' Close is called as well, so the form also shuts when it is not shown modally, where
            ' setting DialogResult alone would not close it.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try


    End Sub

    Private Sub frmOrderEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Const sPROC As String = "frmOrderEditor_KeyDown"
        Dim sCookie As String = String.Empty

        Try

            ' Enter behaves like the OK button and runs the same validation before closing.
            If (e.KeyCode = Keys.Enter) Then
                If (ValidateInput() = False) Then Exit Sub
                Me.DialogResult = DialogResult.OK
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try

    End Sub

    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtQuantity.KeyPress, txtStopPrice.KeyPress, txtLimitPrice.KeyPress

        Const sPROC As String = "Numeric_KeyPress"
        Dim sCookie As String = String.Empty

        Try

            ' Digits, control keys such as Backspace, and punctuation such as '.' or '-' pass.
            ' Letters, spaces and symbols such as '+' are swallowed. Punctuation also lets through
            ' characters such as '!', so ValidateInput still has to parse the text.
            If (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or Char.IsPunctuation(e.KeyChar)) = False Then
                e.Handled = True
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try

    End Sub

    Private Sub cmbOrderClasses_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOrderClasses.SelectedIndexChanged

        Const sPROC As String = "cmbOrderClasses_SelectedIndexChanged"
        Dim sCookie As String = String.Empty

        Try

            Dim oOrderClass As IOrderClassInfo

            ' A negative index means nothing is selected, so there is no class entry to look up.
            If (Me.cmbOrderClasses.SelectedIndex < 0) Then Exit Sub
            oOrderClass = Me.mlistOrderClasses.Item(Me.cmbOrderClasses.SelectedIndex)

            ' The option chain button is usable only while an option class is selected.
            Me.cmdOptionChain.Enabled = (oOrderClass.OrderClass <> IOrder.enuOrderClass.enuStockFuture)

            If (oOrderClass.OrderClass = IOrder.enuOrderClass.enuStockFuture) Then
                ' In option server mode the placeholder "SYM" is shown instead of the data
                ' source's symbol.
                Me.lblSymbol.Text = TIIf((modUtilityMain.goGlobals.Mode <> enuMode.OPTION_SERVER_MODE), CStr(Me.moDP.Symbol), "SYM")
            Else
                ' A class entry that carries its own contract takes precedence. Otherwise the
                ' stored contract is kept only when its side matches the class; for example, a put
                ' contract with the call class falls through to the last branch.
                If (oOrderClass.OptionContract IsNot Nothing) Then
                    Me.lblSymbol.Text = OptionContractDescriptionShort(oOrderClass.OptionContract.Symbol, False)
                ElseIf ((Me.moOptionContract IsNot Nothing) AndAlso (Me.moOptionContract.Call)) AndAlso (oOrderClass.OrderClass = IOrder.enuOrderClass.enuCall) Then
                    Me.lblSymbol.Text = OptionContractDescriptionShort(Me.moOptionContract.Symbol, False)
                ElseIf ((Me.moOptionContract IsNot Nothing) AndAlso (Not Me.moOptionContract.Call)) AndAlso (oOrderClass.OrderClass = IOrder.enuOrderClass.enuPut) Then
                    Me.lblSymbol.Text = OptionContractDescriptionShort(Me.moOptionContract.Symbol, False)
                Else
                    ' Clearing the mismatched contract makes ValidateInput ask for a new one
                    ' before OK is accepted, unless the entry is a leg.
                    Me.moOptionContract = Nothing
                    Me.lblSymbol.Text = "UKN OPT"
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try

    End Sub

    Private Sub cmbOrderTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOrderTypes.SelectedIndexChanged

        Const sPROC As String = "cmbOrderTypes_SelectedIndexChanged"
        Dim sCookie As String = String.Empty

        Try

            Dim nOrderTypes() As IOrder.enuOrderType
            Dim nOrderType As IOrder.enuOrderType
            Dim nSymbolType As enuSymbolType

            ' An empty type list has no entry to map back to an order type.
            If (Me.cmbOrderTypes.Items.Count <= 0) Then Exit Sub
            ' The symbol type follows whether an option contract is held, not which class is
            ' selected.
            If (Me.moOptionContract Is Nothing) Then
                nSymbolType = Me.moDP.SymbolType
            Else
                nSymbolType = enuSymbolType.enuSymbolTypeOption
            End If

            Me.moOrderSupport.GetOrderTypes(nSymbolType, nOrderTypes)
            ' The combo index is mapped into the array returned for that symbol type, so the combo
            ' must have been filled from a GetOrderTypes result in the same order for the index to
            ' name the right type.
            nOrderType = nOrderTypes(Me.cmbOrderTypes.SelectedIndex)

            ' Refills the action and TIF lists for the newly chosen type, keeping their current
            ' choices where the new lists still contain them.
            InitOrderParameters(nSymbolType, nOrderType)

            ' Limit is used only for limit and stop-limit, and stop only for stop-limit and stop-market. Disabled fields are
            ' blanked, because ValidateInput skips them and GetValues stores zero offsets for
            ' them.
            Select Case nOrderType
                Case IOrder.enuOrderType.enuLimit
                    Me.txtLimitPrice.Enabled = True

                    Me.txtStopPrice.Text = ""
                    Me.txtStopPrice.Enabled = False

                Case IOrder.enuOrderType.enuStopLimit
                    Me.txtLimitPrice.Enabled = True
                    Me.txtStopPrice.Enabled = True

                Case IOrder.enuOrderType.enuStopMarket
                    Me.txtLimitPrice.Text = ""
                    Me.txtLimitPrice.Enabled = False

                    Me.txtStopPrice.Enabled = True

                Case Else
                    Me.txtLimitPrice.Text = ""
                    Me.txtLimitPrice.Enabled = False

                    Me.txtStopPrice.Text = ""
                    Me.txtStopPrice.Enabled = False
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try


    End Sub

    ''' <summary>
    ''' Must run before SetValues or GetValues because it sets moOrderSupport and moDP, which every
    ''' later method reads.
    ''' </summary>
    Public Sub Initialize(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal nTemplateTarget As ITradePlanTemplate.enuTemplateTarget)

        Const sPROC As String = "Initialize"
        Dim sCookie As String = String.Empty

        Try

            Dim oOrderClass As IOrderClassInfo
            Dim nMaxClass As IOrder.enuOrderClass
            Dim nClass As IOrder.enuOrderClass

            ' Both fields are assigned before PopulateOrderClasses because selecting the first
            ' class fires the class handler, which reads moDP for the symbol label.
            moOrderSupport = oOrderSupport
            moDP = oDP

            ' Only an options target lists the classes from enuStockFuture through enuPut. Any
            ' other target gets just enuStockFuture.
            If (nTemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions) Then
                nMaxClass = IOrder.enuOrderClass.enuPut
                mbSupportOption = True
            Else
                nMaxClass = IOrder.enuOrderClass.enuStockFuture
                mbSupportOption = False
            End If

            ' Adds one non-leg entry with LegID -1 for each enum value from enuStockFuture to
            ' nMaxClass, in ascending order. GetValues relies on this order when it casts the
            ' combo index back to a class, and ValidateInput treats these entries as needing a
            ' contract whenever they are not stock or future.
            mlistOrderClasses.Clear()
            For nClass = IOrder.enuOrderClass.enuStockFuture To nMaxClass
                oOrderClass = New COrderClassInfo
                oOrderClass.IsLeg = False
                oOrderClass.LegID = -1
                oOrderClass.OrderClass = nClass

                mlistOrderClasses.Add(oOrderClass)
            Next

            PopulateOrderClasses()

            ' The chain button is shown only when goSecurity authorizes the options module.
            ' Whether it is enabled is decided by the class handler and SetValues.
            Me.cmdOptionChain.Visible = goSecurity.AuthorizedOptionsModule()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie)
        End Try

    End Sub

    ''' <summary>
    ''' Loads an existing order into the controls. dEntryValue is the base from which stored offsets
    ''' become prices, and fInitialQuantity turns the stored percentage back into a quantity.
    ''' bFromTradePlan locks the quantity and class fields.
    ''' </summary>
    Public Sub SetValues(ByVal oTPOrder As ITradePlanOrder, ByVal fInitialQuantity As Single, ByVal dEntryValue As Double, ByVal bFromTradePlan As Boolean)

        Const sPROC As String = "SetValues"
        Dim sCookie As String = String.Empty

        Try

            Dim nSymbolType As enuSymbolType
            Dim nRec As Integer

            ' The order's option contract is resolved against the data source's last record before
            ' the label and quantity code read its symbol and unit.
            nRec = CTradePlanUtils.GetLastRec(Me.moDP)
            Me.moOptionContract = oTPOrder.GetOptionContract(Me.moDP, nRec)

            With oTPOrder
                If (.OrderClass = IOrder.enuOrderClass.enuStockFuture) Then
                    nSymbolType = Me.moDP.SymbolType
                    Me.lblSymbol.Text = TIIf((modUtilityMain.goGlobals.Mode <> enuMode.OPTION_SERVER_MODE), CStr(Me.moDP.Symbol), "SYM")
                Else
                    nSymbolType = enuSymbolType.enuSymbolTypeOption
                    Me.lblSymbol.Text = OptionContractDescriptionShort(Me.moOptionContract.Symbol, False)
                End If

                ' Setting the class index fires the class handler, which may rewrite lblSymbol
                ' from the stored contract or clear the contract.
                Me.cmbOrderClasses.SelectedIndex = GetClassIndex(oTPOrder)

                ' Filling the type combo selects an entry and fires the type handler, which
                ' refills the dependent lists. InitOrderParameters then refills them for the
                ' order's own type.
                InitOrderTypes(nSymbolType)
                InitOrderParameters(nSymbolType, .OrderType)

                ' A submitted order shows its absolute quantity. Otherwise the quantity comes from
                ' the stored percentage: 25 percent of an initial 200 shares gives 50. For options
                ' the result is also divided by the contract unit, so 50 percent of 400 with a
                ' unit of 100 gives 2 contracts. When neither case applies, the box keeps its
                ' text.
                If (.OrderSubmitted = True) Then
                    Me.txtQuantity.Text = .Quantity
                ElseIf (fInitialQuantity <> 0.0!) Then
                    If .OrderClass = IOrder.enuOrderClass.enuStockFuture Then
                        Me.txtQuantity.Text = (.QuantityPercent * fInitialQuantity / 100.0!).ToString()
                    Else
                        Me.txtQuantity.Text = (.QuantityPercent * fInitialQuantity / 100.0! / Me.moOptionContract.Unit).ToString()
                    End If
                End If

                ' The action is chosen before the type, but selecting the type fires the type
                ' handler, which refills the action list. The chosen action stays selected only if
                ' the new list still contains it; otherwise the first entry is taken.
                Me.cmbOrderActions.SelectedItem = COrderUtils.OrderActionToString(.OrderAction)
                Me.cmbOrderTypes.SelectedItem = COrderUtils.OrderTypeToString(.OrderType)

                ' Stored offsets are turned back into absolute prices from the entry value, ATR
                ' periods, direction and unit. Only the price fields the order type uses are
                ' filled.
                If (.OrderType = IOrder.enuOrderType.enuLimit) Or (.OrderType = IOrder.enuOrderType.enuStopLimit) Then
                    Me.txtLimitPrice.Text = COrderUtils.GetPriceFromOffset(Me.moDP, nRec, .ATRPeriods, .LimitOffset, .LimitOffsetDirection, .LimitOffsetUnit, dEntryValue, True).ToString()
                End If

                If (.OrderType = IOrder.enuOrderType.enuStopLimit) Or (.OrderType = IOrder.enuOrderType.enuStopMarket) Then
                    Me.txtStopPrice.Text = COrderUtils.GetPriceFromOffset(Me.moDP, nRec, .ATRPeriods, .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dEntryValue, True).ToString()
                End If

                Me.cmbOrderTIFs.SelectedItem = COrderUtils.OrderTIFToString(.OrderTIF)

                ' Quantity cannot be edited when the order comes from the trade plan, and the
                ' class is also fixed for submitted orders. The chain button follows the class
                ' combo but also needs an options target.
                Me.txtQuantity.Enabled = Not bFromTradePlan
                Me.cmbOrderClasses.Enabled = (Not (.OrderSubmitted OrElse bFromTradePlan))
                Me.cmdOptionChain.Enabled = Me.cmbOrderClasses.Enabled AndAlso Me.mbSupportOption
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the dialog's fields into oTPOrder. The CSng and CDbl conversions expect the numeric
    ''' text that ValidateInput accepted before OK.
    ''' </summary>
    Public Sub GetValues(ByVal fInitialQuantity As Single, ByRef oTPOrder As ITradePlanOrder)

        Const sPROC As String = "GetValues"
        Dim sCookie As String = String.Empty

        Try

            Dim nOrderActions() As IOrder.enuOrderAction
            Dim nOrderTIFs() As IOrder.enuTimeInForce
            Dim nOrderTypes() As IOrder.enuOrderType
            Dim sOrderMessages() As String
            Dim bSuccess As Boolean
            Dim bITM As Boolean
            Dim lExpiration As Integer
            Dim nOffsetAmount As Integer
            Dim nSymbolType As enuSymbolType

            With oTPOrder
                ' The combo index is cast straight to an order class, so each entry's position
                ' must equal its class value.
                .OrderClass = CType(Me.cmbOrderClasses.SelectedIndex, IOrder.enuOrderClass)
                If (.OrderClass <> IOrder.enuOrderClass.enuStockFuture) Then
                    .OptionContract = Me.moOptionContract
                    ' When no generic settings are found, the order's previous ITM, expiration and
                    ' offset values stay as they were. Only a successful lookup resets the roll to
                    ' zero.
                    If (GetGenericTradePlanSettings(.OptionContract, Me.moDP, CTradePlanUtils.GetLastRec(Me.moDP), bITM, lExpiration, nOffsetAmount) = True) Then
                        .OptionITM = bITM
                        .OptionRoll = 0
                        .OptionExpiration = lExpiration
                        .OptionOffsetAmount = nOffsetAmount
                    End If
                Else
                    .OptionContract = Nothing
                End If

                If (.OrderClass = IOrder.enuOrderClass.enuStockFuture) Then
                    ' This reverses SetValues: 50 shares of an initial 200 give 25 percent. For
                    ' options the contracts are first multiplied by the unit, so 2 contracts with
                    ' a unit of 100 out of 400 give 50 percent. A zero fInitialQuantity yields an
                    ' infinite percent with Single division rather than an exception.
                    .QuantityPercent = CSng(Me.txtQuantity.Text) / fInitialQuantity * 100.0!
                Else
                    .QuantityPercent = CSng(Me.txtQuantity.Text) * .OptionContract.Unit / fInitialQuantity * 100.0!
                End If

                ' The absolute quantity is stored as well, and SetValues shows it unchanged once
                ' the order is submitted.
                .Quantity = CSng(Me.txtQuantity.Text)

                If (.OrderClass = IOrder.enuOrderClass.enuStockFuture) Then
                    nSymbolType = Me.moDP.SymbolType
                Else
                    nSymbolType = enuSymbolType.enuSymbolTypeOption
                End If

                ' Each combo index is mapped into a freshly fetched array, which must list its
                ' entries in the order the combo shows them.
                moOrderSupport.GetOrderTypes(nSymbolType, nOrderTypes)
                .OrderType = nOrderTypes(Me.cmbOrderTypes.SelectedIndex)

                moOrderSupport.GetOrderTypeSupport(nSymbolType, .OrderType, nOrderActions, sOrderMessages, nOrderTIFs, bSuccess)

                .OrderAction = nOrderActions(Me.cmbOrderActions.SelectedIndex)

                ' The typed price itself is stored as the offset with unit enuOffsetVirtualLevel,
                ' replacing any earlier unit; direction and ATR periods are left untouched. A
                ' price the type does not use gets a zero offset.
                If (.OrderType = IOrder.enuOrderType.enuLimit) Or (.OrderType = IOrder.enuOrderType.enuStopLimit) Then
                    .LimitOffset = CDbl(Me.txtLimitPrice.Text)
                    .LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                Else
                    .LimitOffset = 0.0#
                End If

                If (.OrderType = IOrder.enuOrderType.enuStopLimit) Or (.OrderType = IOrder.enuOrderType.enuStopMarket) Then
                    .StopOffset = CDbl(Me.txtStopPrice.Text)
                    .StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                Else
                    .StopOffset = 0.0#
                End If

                .OrderTIF = nOrderTIFs(Me.cmbOrderTIFs.SelectedIndex)
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the type combo with the types the support object reports for this symbol type, in the
    ''' returned order.
    ''' </summary>
    Private Sub InitOrderTypes(ByVal nSymbolType As enuSymbolType)

        Dim anOrderTypes() As IOrder.enuOrderType

        moOrderSupport.GetOrderTypes(nSymbolType, anOrderTypes)
        PopulateOrderTypes(anOrderTypes)


    End Sub

    Private Sub InitOrderParameters(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

        Dim anOrderActions() As IOrder.enuOrderAction
        Dim anOrderTIFs() As IOrder.enuTimeInForce
        Dim asOrderMessages() As String
        Dim bSuccess As Boolean

        ' An unsupported type falls back to market, so the action and TIF lists are built for
        ' market instead.
        If (Not moOrderSupport.IsOrderTypeSupported(nSymbolType, nOrderType)) Then
            nOrderType = IOrder.enuOrderType.enuMarket
        End If

        moOrderSupport.GetOrderTypeSupport(nSymbolType, nOrderType, anOrderActions, asOrderMessages, anOrderTIFs, bSuccess)

        PopulateOrderActions(anOrderActions)
        PopulateOrderTIFs(anOrderTIFs)

    End Sub

    ''' <summary>
    ''' The previous choice is matched by its display text and reselected if the new list still
    ''' contains it; otherwise the first entry is selected. An old choice at index 0 ends in the
    ''' else branch, which selects the same entry anyway.
    ''' </summary>
    Private Sub PopulateOrderTypes(ByVal anOrderTypes() As IOrder.enuOrderType)

        Dim nIndex As Integer
        Dim oOldValue As Object = Nothing

        If (cmbOrderTypes.SelectedIndex >= 0) Then
            oOldValue = cmbOrderTypes.Items(cmbOrderTypes.SelectedIndex)
        End If

        ' Clearing drops the selection, so the old text is captured first.
        cmbOrderTypes.Items.Clear()

        For nIndex = 0 To anOrderTypes.Length - 1
            cmbOrderTypes.Items.Add(COrderUtils.OrderTypeToString(anOrderTypes(nIndex)))
        Next nIndex

        If ((oOldValue IsNot Nothing) AndAlso (cmbOrderTypes.Items.IndexOf(oOldValue) > 0)) Then
            cmbOrderTypes.SelectedIndex = cmbOrderTypes.Items.IndexOf(oOldValue)
        Else
            cmbOrderTypes.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Same keep-by-text rule as PopulateOrderTypes, applied to the action combo.
    ''' </summary>
    Private Sub PopulateOrderActions(ByVal anOrderActions() As IOrder.enuOrderAction)

        Dim nIndex As Integer
        Dim oOldValue As Object = Nothing

        If (cmbOrderActions.SelectedIndex >= 0) Then
            oOldValue = cmbOrderActions.Items(cmbOrderActions.SelectedIndex)
        End If

        cmbOrderActions.Items.Clear()

        For nIndex = 0 To anOrderActions.Length - 1
            cmbOrderActions.Items.Add(COrderUtils.OrderActionToString(anOrderActions(nIndex)))
        Next nIndex

        If ((oOldValue IsNot Nothing) AndAlso (cmbOrderActions.Items.IndexOf(oOldValue) > 0)) Then
            cmbOrderActions.SelectedIndex = cmbOrderActions.Items.IndexOf(oOldValue)
        Else
            cmbOrderActions.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Same keep-by-text rule as PopulateOrderTypes, applied to the time-in-force combo.
    ''' </summary>
    Private Sub PopulateOrderTIFs(ByVal anOrderTIFs() As IOrder.enuTimeInForce)

        Dim nIndex As Integer
        Dim oOldValue As Object = Nothing

        If (cmbOrderTIFs.SelectedIndex >= 0) Then
            oOldValue = cmbOrderTIFs.Items(cmbOrderTIFs.SelectedIndex)
        End If

        cmbOrderTIFs.Items.Clear()

        For nIndex = 0 To anOrderTIFs.Length - 1
            cmbOrderTIFs.Items.Add(COrderUtils.OrderTIFToString(anOrderTIFs(nIndex)))
        Next nIndex

        If ((oOldValue IsNot Nothing) AndAlso (cmbOrderTIFs.Items.IndexOf(oOldValue) > 0)) Then
            cmbOrderTIFs.SelectedIndex = cmbOrderTIFs.Items.IndexOf(oOldValue)
        Else
            cmbOrderTIFs.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Builds the class combo from mlistOrderClasses, labelling leg entries by LegIDToAlpha of
    ''' their LegID and other entries by class name, so combo item i stays list entry i.
    ''' </summary>
    Private Sub PopulateOrderClasses()

        Dim nIndex As Integer
        Dim oOrderClass As IOrderClassInfo
        Dim oOldValue As Object = Nothing

        If (cmbOrderActions.SelectedIndex >= 0) Then
            oOldValue = cmbOrderClasses.Items(cmbOrderClasses.SelectedIndex)
        End If

        cmbOrderClasses.Items.Clear()

        For nIndex = 0 To Me.mlistOrderClasses.Count - 1
            oOrderClass = Me.mlistOrderClasses(nIndex)
            If (oOrderClass.IsLeg) Then
                cmbOrderClasses.Items.Add(TL("Leg %1", CTradePlanUtils.LegIDToAlpha(oOrderClass.LegID)))
            Else
                cmbOrderClasses.Items.Add(COrderUtils.OrderClassToString(oOrderClass.OrderClass))
            End If
        Next nIndex

        If ((oOldValue IsNot Nothing) AndAlso (cmbOrderClasses.Items.IndexOf(oOldValue) > 0)) Then
            cmbOrderClasses.SelectedIndex = cmbOrderClasses.Items.IndexOf(oOldValue)
        Else
            ' After Clear the selection is -1, so selecting index 0 fires the class handler, which
            ' sets the symbol label.
            cmbOrderClasses.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' A leg entry's LegID match is tried before a class match. If neither matches, the first
    ''' entry is used.
    ''' </summary>
    Private Function GetClassIndex(ByVal oTPOrder As ITradePlanOrder) As Integer

        Dim nIndex As Integer
        Dim oOrderClass As IOrderClassInfo

        For nIndex = 0 To mlistOrderClasses.Count - 1
            oOrderClass = mlistOrderClasses(nIndex)
            If oOrderClass.IsLeg AndAlso oOrderClass.LegID = oTPOrder.LegID Then Return nIndex
        Next

        For nIndex = 0 To mlistOrderClasses.Count - 1
            oOrderClass = mlistOrderClasses(nIndex)
            ' Entries built by Initialize are never legs, so for them only this class match can
            ' succeed.
            If oOrderClass.OrderClass = oTPOrder.OrderClass Then Return nIndex
        Next

        Return 0

    End Function

    ''' <summary>
    ''' Checks run in a fixed order: stop price, limit price, quantity, then option contract. The
    ''' first failure shows a message and returns False. Price fields are checked only while
    ''' enabled, which the type handler decides.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        Dim vDummyDate As Date
        Dim vDummyDouble As Double
        Dim vDummySingle As Single
        Dim sDelimiter As Char
        Dim oOrderClass As IOrderClassInfo

        sDelimiter = " "c
        vDummyDate = Now
        If (Me.txtStopPrice.Enabled) Then
            If (Me.txtStopPrice.Text.Length = 0) OrElse (Me.txtStopPrice.Text.Trim(sDelimiter).Length = 0) Then
                MsgBox(TL("You must enter a valid stop price.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Stop Price"))
                Return False
            End If

            ' TryParse guards the CDbl that follows, so text such as "1.2.3" is reported to the
            ' user instead of raising.
            If ((Double.TryParse(Me.txtStopPrice.Text, vDummyDouble) = False) OrElse (CDbl(Me.txtStopPrice.Text) <= 0.0#)) Then
                MsgBox(TL("The stop price must be a positive numeric value.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Stop Price"))
                Return False
            End If
        End If

        If (txtLimitPrice.Enabled) Then
            If (Me.txtLimitPrice.Text.Length = 0) OrElse (Me.txtLimitPrice.Text.Trim(sDelimiter).Length = 0) Then
                MsgBox(TL("You must enter valid limit price to save an order.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Limit Price"))
                Return False
            End If

            If ((Double.TryParse(Me.txtLimitPrice.Text, vDummyDouble) = False) OrElse (CDbl(Me.txtLimitPrice.Text) <= 0.0#)) Then
                MsgBox(TL("The limit price must be a positive numeric value.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Limit Price"))
                Return False
            End If
        End If

        If (Me.txtQuantity.Text.Length = 0) OrElse (Me.txtQuantity.Text.Trim(sDelimiter).Length = 0) Then
            MsgBox(TL("You must enter a quantity.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Quantity"))
            Return False
        End If

        If (Single.TryParse(Me.txtQuantity.Text, vDummySingle) = False) OrElse (CSng(Me.txtQuantity.Text) <= 0.0!) Then
            MsgBox(TL("The order quantity must be a positive numeric value.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Quantity"))
            Return False
        End If

        ' A contract is demanded only for entries that are neither stock nor legs; a leg entry is
        ' accepted without one.
        oOrderClass = mlistOrderClasses(Me.cmbOrderClasses.SelectedIndex)

        If oOrderClass.OrderClass <> IOrder.enuOrderClass.enuStockFuture Then
            If oOrderClass.LegID < 0 Then
                If Me.moOptionContract Is Nothing Then MsgBox(TL("You must select an option contract before you can continue."), MsgBoxStyle.Information, TL("Missing Option Contract")) : Return False
            End If
        End If

        Return True
    End Function

End Class
