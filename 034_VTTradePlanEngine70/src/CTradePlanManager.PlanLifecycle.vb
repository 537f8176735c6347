Imports System.IO
Imports dao
Imports VTBase70
Imports VTBase70.frmSplash
Imports VTBase70.frmSplash.CCallback
Imports VTBase70.modLocalize
Imports VTBase70.modMain
Imports VTBrokerageUI70
Imports VTBrokerageUI70.frmAlert
Imports VTBrokerageUtility70.CDBUtils
Imports VTBrokerageUtility70.COrderUtils
Imports VTBrokerageUtility70.CLogUtils
Imports VTEditor70.CEditor
Imports VTUtility70
Imports VTUtility70.modAppUtils
Imports VTUtility70.modDBUtils
Imports VTUtility70.modUtility
Imports VTUtility70.CUtility
Imports VTUtility70.CPeriod

Partial Public Class CTradePlanManager
    Implements ITradePlanManager, IOrderEventsNotify, IPositionEventsNotify, IOTDataNotifyTicks, INSAnalyzeNotify
    '================================================================
    ' Class-level Declarations
    '================================================================

    '=========================================================================

#Region "Interface Functions"
    ''' =========================================================================
    ''' <summary>
    ''' MAIN ORDER ENTRY POINT FOR TRADE PLAN
    ''' Create the trade plan, recreating it entirely from the parameters passed to
    ''' this routine.  If the plan already has "Started" execution (First order has
    ''' been submitted), you have to cancel out the orders for all other conditions
    ''' and then recreate all of the ticket based orders.
    ''' 
    ''' WE'RE LETTING THSI FUNCITON BE CALLED REPEATEDLY HERE FOR THE PURPOSES
    ''' OF JUST CHANGING THE CURRENT PLAN SELECTION.
    ''' </summary>
    ''' =========================================================================
    Private Function CreateTradePlanRealMode(
        oOrderSupport As IOrderSupport,
        oDP As CNSDPBase,
        nEntryRec As Integer,
        dEntryPrice As Double,
        nOrderAction As IOrder.enuOrderAction,
        sProfile As String,
        bDragging As Boolean,
        ByRef sError As String
    ) As Boolean
        Dim nIndex As Integer

        ' No new plan windows are opened once disposal has started.
        If mbDisposing Then Return False
        ' Without at least one record, False is returned and sError is left unset.
        If oDP IsNot Nothing AndAlso oDP.NumRec > 0 Then
            ' This is somewhat different in this mode unlike the others we
            ' don't want two plan setup windows vying for screen space
            ' when one is all we're ever probably going to need and we're
            ' never going to need more than one.  Therefore we simply bring
            ' the window to the from if it's already created and do something
            ' with it.   In the standard [trading from charts] mode we want
            ' this multiple form idea to work as designed to handle more
            ' robustly allowing end users to select plans not attached to
            ' the current symbol.

            If moTradePlanSetup Is Nothing Then
                Dim oNSSymbol As INSSymbol = Nothing
                ' Cash symbols are rejected before the symbol lookup is even tried.
                If oDP.SymbolType = enuSymbolType.enuSymbolTypeCash OrElse Not moOTUtility.GetSymbolInfo(oDP.Symbol, oDP.Country, oNSSymbol) Then
                    sError = TL("Could not obtain symbol information for the symbol. " & vbCrLf &
                        "Ensure this is not a composite chart or custom symbol of some kind.")
                    Return False
                End If

                Dim nQuantity As Integer
                ' The template is chosen before the side because the long and short plans both
                ' come from it.
                Dim oTemplate = DetermineTemplate(msDefaultTemplate, sProfile, oDP)
                Dim oTradePlan As ITradePlan
                Dim oPosition As IPositionManager
                Dim colTemplateNames As List(Of String)

                If oTemplate IsNot Nothing Then
                    ' Done is called in Finally, so the busy cursor is also cleared by the early
                    ' return at 116.
                    goMouse.Busy()
                    Try
                        ' A zero or negative entry price means the close of the entry record is
                        ' used.
                        If dEntryPrice <= 0 Then dEntryPrice = oDP.Close(nEntryRec)

                        ' The long plan is used only for a Buy whose entry is at or above the
                        ' tick-rounded close. Example: close 10.00 with a Buy at 10.05 gives
                        ' LongPlan. A Buy at 9.95, or any Sell, gives ShortPlan.
                        If nOrderAction = IOrder.enuOrderAction.enuBuy AndAlso dEntryPrice >= VTBrokerageUtility70.COrderUtils.RoundPrice(oDP.Close(nEntryRec), oDP.TickSize) - 0.00001 Then
                            oTradePlan = oTemplate.LongPlan
                        Else
                            oTradePlan = oTemplate.ShortPlan
                        End If

                        SetupTradePlan(oTradePlan, oDP, bDragging, dEntryPrice, nOrderAction, nIndex)

                        ' The position is looked up through the plan's own account and symbol
                        ' fields, so those must already be filled at this point.
                        oPosition = moClient.OpenPositionCollection().Position(oTradePlan.AccountName, oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
                        colTemplateNames = GetProperTemplateNames(oDP, oPosition)

                        If colTemplateNames.Count <= 0 Then
                            sError = TL("Could not load trade plan templates for the current symbol type. " & vbCrLf &
                                "Please ensure you have at least one template for the symbol type you are attempting to trade.")
                            Return False
                        End If
                        moOTUtility.CurrentOrderDetails(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression,
                                                        Date.MinValue, Date.MinValue, nQuantity, Nothing, 0)
                        ' The editor is created and initialized first because the setup window
                        ' takes it in its own Initialize.
                        moTradePlanEditor = New frmTradePlanEditor()
                        moTradePlanSetup = New frmTradePlanSetup()
                        moTradePlanEditor.Initialize(oOrderSupport, moOTUtility, mcolAllStops, dEntryPrice, False, moOTUtility.ActiveChartHandle())
                        moTradePlanSetup.Initialize(colTemplateNames, oOrderSupport, moOTUtility, moClient.Broker, moTradePlanEditor,
                                                    oTradePlan, oPosition, oNSSymbol, oDP, nQuantity, moOTUtility.ActiveChartHandle, oTemplate.CopyLong, False, sProfile)
                        moTradePlanSetup.Show()
                    Finally
                        goMouse.Done()
                    End Try
                Else
                    sError = TL("Could not load default trade plan template '%1'. " & vbCrLf &
                        "Go to Edit-->Trade Plans and select a new default template.", msDefaultTemplate)
                    Return False
                End If
                ' True means a new setup window was opened. Bringing an existing window forward,
                ' or having no data, returns False at 140.
                Return True
            Else
                ' Only one setup window is kept in this mode. A second request restores and raises
                ' it, and no new plan is built.
                moTradePlanSetup.WindowState = FormWindowState.Normal
                moTradePlanSetup.BringToFront()
            End If
        End If
        Return False
    End Function
    ''' =========================================================================
    ''' <summary>
    ''' This Routine handles the basic CreateTradePlan in "Remote Mode"
    ''' </summary>
    ''' =========================================================================
    Private Function CreateTradePlanRemoteMode(
        oOrderSupport As IOrderSupport,
        oDP As CNSDPBase,
        nEntryRec As Integer,
        dEntryPrice As Double,
        nOrderAction As IOrder.enuOrderAction,
        sProfile As String,
        bDragging As Boolean,
        ByRef sError As String
    ) As Boolean
        ' This is somewhat different in this mode unlike the others. We
        ' don't want two plan setup windows vying for screen space
        ' when one is all we're ever probably going to need and we're
        ' never going to need more than one.  Therefore we simply bring
        ' the window to the form if it's already created and do something
        ' with it.  In the standard [trading from charts] mode we want
        ' this multiple form idea to work as designed to handle more
        ' robustly allowing end users to select plans not attached to
        ' the current smybol.
        Dim nQuantity As Single
        Dim colTemplateNames As List(Of String)
        Dim nIndex As Integer
        Dim nOrderQuantity As Integer

        If moTradePlanRemote Is Nothing Then
            Dim oNSSymbol As INSSymbol = Nothing

            If Not moOTUtility.GetSymbolInfo(oDP.Symbol, oDP.Country, oNSSymbol) Then
                sError = TL("Could not obtain symbol information for the symbol. " & vbCrLf &
                    "Ensure this is not a composite chart or custom symbol of some kind.")
                Return False
            End If

            Dim oTemplate = DetermineTemplate(msDefaultTemplate, sProfile, oDP)
            If oTemplate Is Nothing Then
                sError = TL("Could not load default trade plan template '%1'. " & vbCrLf &
                    "Go to Edit-->Trade Plans and select a new default template.", msDefaultTemplate)
                Return False
            End If

            Dim oTradePlan As ITradePlan

            If dEntryPrice <= 0 Then dEntryPrice = oDP.Close(nEntryRec)
            ' Same side rule as the chart mode, but the close is not rounded to the tick size
            ' first.
            If nOrderAction = IOrder.enuOrderAction.enuBuy AndAlso dEntryPrice >= oDP.Close(nEntryRec) - 0.00001 Then
                oTradePlan = oTemplate.LongPlan
            Else
                oTradePlan = oTemplate.ShortPlan
            End If

            Dim oPosition As IPositionManager = moClient.OpenPositionCollection().Position(oTradePlan.AccountName, oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
            colTemplateNames = GetProperTemplateNames(oDP, oPosition)

            If colTemplateNames.Count <= 0 Then
                sError = TL("Could not load trade plan templates for the current symbol type. " & vbCrLf &
                    "Please ensure you have at least one template for the symbol type you are attempting to trade.")
                Return False
            End If

            ' The plan's base template name is added so the template list always contains the
            ' current selection.
            If Not colTemplateNames.Contains(oTradePlan.TradePlanBase) Then
                colTemplateNames.Add(oTradePlan.TradePlanBase)
            End If

            ' The remote plan always uses the default account and the chart's symbol and period,
            ' replacing the values from the template.
            oTradePlan.AccountName = moClient.DefaultAccount.AccountName
            oTradePlan.Symbol = oDP.Symbol
            oTradePlan.Country = oDP.Country
            oTradePlan.Exchange = oDP.Exchange
            oTradePlan.SymbolType = oDP.SymbolType
            oTradePlan.Periodicity = oDP.Periodicity
            oTradePlan.Compression = oDP.Compression
            ' The window is built only when the first step has at least one condition. True is
            ' returned at 241 either way.
            If oTradePlan.NumSteps > 0 AndAlso oTradePlan.Steps.Item(0).NumConditions > 0 Then
                SetupTradePlan(oTradePlan, oDP, bDragging, dEntryPrice, nOrderAction, nIndex)
                moOTUtility.CurrentOrderDetails(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression,
                                                Date.MinValue, Date.MinValue, nOrderQuantity, Nothing, 0)
                Dim oTradeSize As CTradeSize = New CTradeSize(oNSSymbol, oDP.Date(nEntryRec), dEntryPrice, nOrderQuantity, oOrderSupport, sProfile)
                With oTradeSize
                    .UpdateAccount(moClient.DefaultAccount.AccountName)
                    ' The default quantity comes from the profile's AllocationControl parameters,
                    ' sized at the entry record's date and price.
                    Dim oIni As New VTUtility70.CIni(ProfileDBPath(sProfile), INITableName)
                    Dim oParameters = .LoadParameters(oIni, "AllocationControl", oDP)
                    nQuantity = .GetDefaultMethodQuantity(oDP, nEntryRec, oParameters, oIni, oTradePlan)
                    oIni.Dispose()
                    oIni = Nothing

                End With

                ' The main window's bounds are passed so the remote window can be placed relative
                ' to it.
                Dim tWindow As IWindowInfo = Nothing
                moOTUtility.MainWindowDetails(tWindow)

                moTradePlanRemote = New frmTradePlanSetupRemote()
                moTradePlanRemote.Initialize(colTemplateNames, oTradePlan.TradePlanBase, oTradePlan,
                    nQuantity, moOTUtility.ActiveChartHandle, tWindow.Left, tWindow.Top, tWindow.Width, tWindow.Height, sProfile, oDP)
                moOTUtility.RefreshChart(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
                moTradePlanRemote.Show()
                moTradePlanRemote.BringToFront()
            End If
            Return True
        Else
            ' An existing remote window is restored and raised. This path returns False.
            moTradePlanRemote.WindowState = FormWindowState.Normal
            moTradePlanRemote.BringToFront()
        End If
        Return False
    End Function
#End Region

#Region "Utility Functions"
    ''' =========================================================================
    ''' <summary>
    ''' Determine the correct template to use, given the symbol type
    ''' if the selected template does not match the chart symbol type,
    ''' I override it.  If this is the case, simply use the first template
    ''' of the correct type alphabetically.
    ''' </summary>
    ''' =========================================================================
    Private Function DetermineTemplate(
        sDefaultTemplate As String,
        sProfile As String,
        oDP As CNSDPBase
    ) As ITradePlanTemplate
        Dim oTemplate As ITradePlanTemplate = Nothing
        Dim colTemplates As List(Of String)

        If oTemplate Is Nothing Then
            oTemplate = TradePlanTemplate(sDefaultTemplate)
        End If

        ' For Now, use the directly requested default template except for
        ' two cases where we automatically override and simply take the first
        ' template we can find of the appropriate symbol type.
        If oDP.SymbolType = enuSymbolType.enuSymbolTypeFuture OrElse
            oDP.SymbolType = enuSymbolType.enuSymbolTypeCommodity Then
            ' Futures and cash commodities are switched to the first stocks-and-futures template when
            ' the default targets something else. If the default itself failed to load, this block
            ' is skipped and Nothing is returned at 284.
            If oTemplate IsNot Nothing AndAlso oTemplate.Target <> ITradePlanTemplate.enuTemplateTarget.enuStocksFutures Then
                colTemplates = TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuStocksFutures)
                If colTemplates.Count > 0 Then
                    oTemplate = TradePlanTemplate(colTemplates.Item(0))
                End If
            End If
        End If

        If oTemplate Is Nothing Then Return Nothing

        ' An options-only template on a symbol without options falls back to the first template
        ' that targets all symbols. If no such template exists, the options-only template is kept.
        If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions Then
            If Not oDP.SupportsOptions Then        '10/20/09
                colTemplates = TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuStocksFutures)
                If colTemplates.Count > 0 Then
                    oTemplate = TradePlanTemplate(colTemplates.Item(0))
                End If
            End If
        End If

        Return oTemplate
    End Function
    ''' =========================================================================
    ''' <summary>
    ''' Check the "best strategy" and other parameters to attempt to load
    ''' a strategy from a file.
    ''' </summary>
    ''' =========================================================================
    Private Function LoadSignalTemplate(
        sProfile As String,
        sSymbol As String,
        sCountry As String,
        sExchange As String,
        nSymbolType As enuSymbolType,
        nPeriodicity As enuPeriodicity,
        nCompression As Short
    ) As ITradePlanTemplate
        Dim bFound As Boolean
        Dim oIni As CIni
        Dim oDB1 As Database
        Dim oRS As Recordset
        Dim oStrategyDB As Database
        Dim sSQL As String
        Dim oTemplate As ITradePlanTemplate = Nothing
        Dim oBinary As BinaryReader = Nothing
        Dim sPrefix As String
        Dim sTPField As String
        Dim sSection As String
        Dim sStrategy As String
        Dim sStrategyFullPath As String

        ' A non-empty BestStrategy takes priority over the per-symbol strategy stored in the
        ' profile database.
        If (goVote.BestStrategy = "") Then
            sPrefix = FieldPrefix(nPeriodicity, nCompression)
            sTPField = sPrefix & "Strategy"
            oDB1 = goDBEngine.OpenDatabase(AppPath() & "\Profiles\" & sProfile & ".otp", False, False)
            ' The strategy column name depends on periodicity and compression, and the column may
            ' not exist for every combination. In that case no strategy is found and Nothing is
            ' returned.
            If DAOFieldExists(oDB1, "FocusList_All Strategies", sTPField) Then
                ' String values go through SQLFixup before being placed in quotes. The symbol type
                ' is written as a bare integer.
                sSQL = "Select [" & sTPField &
                    "] From [FocusList_All Strategies] Where [Symbol] = '" & SQLFixup(sSymbol) &
                    "' AND       [Country] = '" & SQLFixup(sCountry) &
                    "' AND       [ExchangeName] = '" & SQLFixup(sExchange) &
                    "' AND       [Type] = " & CInt(nSymbolType)
                oRS = oDB1.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly, RecordsetOptionEnum.dbReadOnly)
                If Not oRS.EOF Then
                    sStrategy = CStr(If(IsDBNull(oRS.Fields(sTPField).Value), "", oRS.Fields(sTPField).Value))
                End If
                oRS.Close()
            End If

            oDB1.Close()
        Else
            sStrategy = goVote.BestStrategy
        End If

        ' sStrategy is still Nothing when no row or column was found, so this check also covers
        ' that case.
        If sStrategy IsNot Nothing AndAlso sStrategy.Length > 0 Then
            sStrategy = CleanStrategyNameEx(sStrategy)
            sStrategyFullPath = AppPath() & "\Strategies\" & sStrategy & ".ots"
            If Not File.Exists(sStrategyFullPath) Then
                sStrategy = CleanStrategyNameEx(sStrategy)
            End If
            If File.Exists(sStrategyFullPath) Then 'Strategy may include path(s) to locate the strategy file in we just take filename

                oIni = New CIni(sStrategyFullPath, "_VotingTree")

                ' The trade plan section is looked for in the Start section, then one Link_0 step
                ' further. It is not searched any deeper.
                sSection = oIni.LoadData("Start", "Section", "")
                bFound = (InStr(sSection, "TradePlans", CompareMethod.Text) > 0)
                If Not bFound Then
                    sSection = oIni.LoadData(sSection, "Link_0", "")
                    bFound = (InStr(sSection, "TradePlans", CompareMethod.Text) > 0)
                End If
                oIni.Dispose()
                If bFound Then
                    oStrategyDB = goDBEngine.OpenDatabase(sStrategyFullPath, False, False)
                    sSQL = "Select * From [" & sSection & "_Data]"
                    oRS = oStrategyDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)
                    ' Only the first record of the section's data table is read.
                    If Not oRS.EOF Then
                        oBinary = ReadBinaryData(oRS.Fields("TradePlanData")) 'May need to be "trade plan" or whatever is coded in the strategy
                    End If
                    If oBinary IsNot Nothing Then
                        oTemplate = New CTradePlanTemplate
                        oTemplate.FromBinary("", "", "", "", enuSymbolType.enuSymbolTypeInvalid, enuPeriodicity.enuPeriodInvalid, 0,
                            "", mcolAllStops, moOTUtility, oBinary)
                        oBinary.Close()
                        ' A template loaded from a strategy is saved only when its name is not
                        ' already known. An existing template with the same name is left
                        ' unchanged.
                        If Not gcolTemplates.ContainsKey(oTemplate.TemplateName) Then
                            SaveNewTemplate(oTemplate)
                        End If
                    End If
                    oRS.Close()
                    oStrategyDB.Close()
                End If

            End If
        End If

        Return oTemplate
    End Function
    ''' =========================================================================
    ''' <summary>
    ''' Update the trade plan from a position event.  When the position has gone
    ''' flat (or was removed) the plan is completed, otherwise it is marked as
    ''' started.
    ''' </summary>
    ''' =========================================================================
    Private Sub UpdateTradePlanFromPosition(
        oPosition As IPosition,
        bRemoved As Boolean
    )
        Dim bEditing As Boolean
        Dim dLastDate As Date
        Dim dLastPrice As Double
        Dim nIndex As Integer
        Dim bComplete As Boolean
        Dim nSymbolType As enuSymbolType
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep
        Dim oDP As CNSDPBase
        Dim oPositionManager As IPositionManager
        Dim oPlanOrder As ITradePlanOrder
        Dim oTradePlan As ITradePlan
        Dim sAccount As String
        Dim sCountry As String
        Dim sExchange As String
        Dim sSymbol As String

        LogIt(String.Format("{0}, {1}: TradePlanManager update from position event (Country: {2}, SymbolType: {3}, Closeable Quantity: {4}, Pending Buy Quantity {5}, Pending Sell Quantity {6}).",
            oPosition.Symbol, oPosition.Exchange, oPosition.Country, oPosition.SymbolType,
            oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity), enuLogFrequency.EveryTime)
        sAccount = oPosition.AccountName
        ' Underlyer fields are used so that an option position finds the plan of its underlying
        ' symbol.
        sSymbol = oPosition.UnderlyerSymbol
        sCountry = oPosition.UnderlyerCountry
        sExchange = oPosition.UnderlyerExchange
        nSymbolType = oPosition.UnderlyerSymbolType
        oPositionManager = moClient.OpenPositionCollection().Position(sAccount, sSymbol, sCountry, sExchange, nSymbolType)
        oTradePlan = GetActiveTradePlan(sSymbol, sCountry, sExchange, nSymbolType, bEditing, bEditing, nIndex, nIndex)
        If oTradePlan IsNot Nothing Then
            ' The plan is treated as finished when the position was removed, is unknown, or has
            ' nothing active and nothing pending.
            bComplete = bRemoved OrElse oPositionManager Is Nothing OrElse
                (oPositionManager.NumActive() = 0 AndAlso oPositionManager.NumPending() = 0)
            If bComplete Then
                oStep = oTradePlan.Steps.Item(oTradePlan.CurrentStep)
                ' On the first step, a flat position completes the plan only if an order was
                ' already submitted. A plan that is flat because nothing was ever sent stays open.
                If oTradePlan.CurrentStep = 0 Then
                    bComplete = oStep.HasSubmittedOrder()
                ElseIf Not oTradePlan.Completed And oTradePlan.CurrentStep > 0 Then
                    For Each oCondition In oStep.Conditions
                        If oCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
                            For Each oPlanOrder In oCondition.Orders()
                                ' AndAlso binds tighter than OrElse, so an order keeps the plan
                                ' open when it is either submitted and accepted, or filled. For
                                ' example, a submitted order still waiting for acceptance does not
                                ' hold the plan open.
                                If oPlanOrder.OrderSubmitted AndAlso oPlanOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderLive OrElse oPlanOrder.OrderFilled Then
                                    bComplete = False
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            End If
            oDP = moDataManager.GetDP(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType, oTradePlan.Periodicity, oTradePlan.Compression)
            ' A data set with zero records still takes this path. Now is used only when no data
            ' set is returned or NumRec is negative.
            If oDP IsNot Nothing AndAlso oDP.NumRec >= 0 Then
                moDataManager.GetLastBarInfo(oDP, nIndex, dLastDate, dLastPrice)
            Else
                dLastDate = Now
            End If
            If bComplete Then
                CompleteTradePlan(oTradePlan, oPosition, dLastDate, False)
            ElseIf Not oTradePlan.Started Then
                oTradePlan.Started = True
                UpdateTradePlan(moClient.Name, oTradePlan)
            End If
            With oTradePlan
                ' With a plan, the update is sent under the plan's own symbol fields. Without one,
                ' it is sent under the position's fields at 474.
                TransmitTradeUpdate(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, oPosition, Nothing, False)
            End With
        Else
            With oPosition
                TransmitTradeUpdate(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, oPosition, Nothing, False)
            End With
        End If
        moOTUtility.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
        ' The trade ID is deleted only when the position is flat and an exit price was recorded.
        If oPositionManager Is Nothing OrElse (oPositionManager.NumActive() <= 0 AndAlso oPositionManager.NumPending() <= 0) Then
            If oPosition.ExitPrice > 0 Then
                With oPosition
                    DeleteTradeID(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
                End With
            End If
        End If
    End Sub
    ''' =========================================================================
    ''' <summary>
    ''' Find order - this routine breaks if it finds a pending order with the 
    ''' matching string
    ''' </summary>
    ''' =========================================================================
    Private Function FindOrder(
        oTradePlan As ITradePlan,
        sSearchString As String,
        bToken As Boolean,
        ByRef oOrderStep As ITradeStep,
        ByRef oOrderCondition As ITradeCondition,
        ByRef oTradePlanOrder As ITradePlanOrder
    ) As Boolean
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oPlanOrder As ITradePlanOrder

        ' The orders of every virtual, order or combined condition are searched. The first
        ' case-insensitive match on token or order number wins. When nothing matches, the result is False and the
        ' ByRef outputs are not assigned.
        For Each oStep In oTradePlan.Steps
            For Each oCondition In oStep.Conditions
                If oCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
                    For Each oPlanOrder In oCondition.Orders()
                        If (bToken AndAlso StrComp(oPlanOrder.OrderToken, sSearchString, CompareMethod.Text) = 0) Or
                            (Not bToken AndAlso StrComp(oPlanOrder.OrderNumber, sSearchString, CompareMethod.Text) = 0) Then
                            oOrderStep = oStep
                            oOrderCondition = oCondition
                            oTradePlanOrder = oPlanOrder
                            FindOrder = True
                            Exit For
                        End If
                    Next
                End If
                If FindOrder Then Exit For
            Next
            If FindOrder Then Exit For
        Next
    End Function
    ''' =========================================================================
    ''' <summary>
    ''' Update Submitted Price, Handle the special Pegged Order Types (Stop Limit)
    ''' where we had to submit two prices. We could do this for others such as 
    ''' trailing stops as well
    ''' </summary>
    ''' =========================================================================
    Private Sub UpdateSubmittedPrice(
        oTPOrder As ITradePlanOrder,
        oOrder As IOrder
    )
        Select Case True
            ' This case must stay first. A stop-limit type also passes IsLimitOrder, so a later
            ' position would record only the limit price and drop the stop price.
            Case IsLimitOrder(oTPOrder.OrderType) And IsStopOrder(oTPOrder.OrderType)
                oTPOrder.SubmittedPrice = oOrder.LimitPrice
                oTPOrder.SubmittedStopPrice = oOrder.StopPrice
            Case IsLimitOrder(oTPOrder.OrderType)
                oTPOrder.SubmittedPrice = oOrder.LimitPrice
            Case IsStopOrder(oTPOrder.OrderType)
                oTPOrder.SubmittedPrice = oOrder.StopPrice
            ' Reached only for types that are neither limit nor stop. The trail offset is stored
            ' in SubmittedStopPrice, and SubmittedPrice is left as it was.
            Case IsTrailingOrder(oTPOrder.OrderType)
                oTPOrder.SubmittedStopPrice = oOrder.TrailOffset
            Case Else
                oTPOrder.SubmittedPrice = oOrder.LastPrice
        End Select
    End Sub
    ''' =========================================================================
    ''' <summary>
    ''' Handle actions where a TradePlan or TradeID has been completed.  That is
    ''' either it was SOLD/COVERED or cancelled (in a sense to my program all the 
    ''' same).  The trigger for this action is seeing the OrderFilled event on
    ''' the close order such that the position goes to zero, everywhere where this
    ''' trigger set is found, then it is handled in this single routine.<para/>
    ''' 
    ''' If a trade plan is cancelled before entry (nothing was actually entered)
    ''' Go ahead and clear it from the databases.  Otherwise, NEVER CLEAR A TRADE
    ''' PLAN, instead make sure it is complete.
    ''' </summary>
    ''' =========================================================================
    Private Sub CompleteTradePlan(
        oTradePlan As ITradePlan,
        oPosition As IPosition,
        dCompletedDate As Date,
        bCancelled As Boolean
    )
        With oTradePlan
            moClient.ClearOpenNotifications(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
            ' I don't believe we can have multiple positions at once, but just in case, make
            ' sure we aren't going to lose track of anything that might actually be open.
            ' FIX#119156 - by design, we won't remove the plan if the orders cannot be cancelled !!
            Dim sError As String = Nothing
            ' Orders are cancelled only while the plan is still on its first step. If that cancel
            ' fails, the method returns here and the plan is neither deleted, updated nor marked
            ' completed. Open notifications have already been cleared at this point.
            If .CurrentStep = 0 AndAlso Not moClient.CancelOrdersByUnderlyer(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, sError) Then
                Dim oAlert As New frmAlert
                oAlert.ShowAlert(TL("Existing orders remain!"),
                    TL("Cancelling orders when closing plan for '%1' failed with reason: '%2'.", .Symbol, sError),
                    60)
                LogIt(String.Format("{0}, {1}: Cancelling orders during plan completion failed (Trade Plan: {2}, Cancelled: {3}, Date: {4})",
                    .Symbol, .Exchange, oTradePlan.TradePlanBase, bCancelled, dCompletedDate), enuLogFrequency.EveryTime)
                Return
            End If
            ' The plan is marked completed first, so the saved plan reads as completed (inactive).
            .Completed = True
            .CompletedDate = dCompletedDate
            ' Deleting from the database and the cache is reserved for cancelled plans. A
            ' completed plan is kept and saved instead.
            If bCancelled Then
                ' nothing has been submitted go ahead and obliterate the trade plan
                DeleteTradePlan(oTradePlan, moClient.Name())
                moActiveCache.Remove(.Symbol, .Country, .Exchange, .SymbolType)
            Else
                ' Plan was worth entering go ahead and update the
                ' plan and then also send the empty position so we can resize charts
                ' Say Now that I have DB's the plan will stand on it's own
                ' without needing to refetch the position (we pass it here just to
                ' refresah the chart) ...
                UpdateTradePlan(moClient.Name, oTradePlan)
            End If
            If bCancelled Then
                ' A cancelled trade is recalled when possible. Otherwise a normal update is sent,
                ' as for completed plans.
                If CanRecallTrade(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) Then
                    ' 12/31/07
                    TransmitTradeRecall(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
                Else
                    TransmitTradeUpdate(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, oPosition, Nothing, False)
                End If
            Else
                TransmitTradeUpdate(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, oPosition, Nothing, False)
            End If

            LogIt(String.Format("{0}, {1}: Trade Plan removed (Trade Plan: {2}, Cancelled: {3}, Date: {4})",
                .Symbol, .Exchange, oTradePlan.TradePlanBase, bCancelled, dCompletedDate), enuLogFrequency.EveryTime)
            moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
        End With
    End Sub
    ''' =========================================================================
    ''' <summary>
    ''' Delete a template from the active memory as well as from
    ''' disk if it exists on disk.
    ''' </summary>
    ''' =========================================================================
    Private Sub DeleteTemplate(
        sTemplateName As String
    )
        ' Deleting a name missing from disk or memory is allowed. Each store is checked on its
        ' own.
        Dim oInfo As New FileInfo(CTradePlanUtils.TemplatePath & sTemplateName & CTradePlanUtils.TemplateExtension)

        If oInfo.Exists Then
            oInfo.Delete()
        End If

        If gcolTemplates.ContainsKey(sTemplateName) Then
            gcolTemplates.Remove(sTemplateName)
        End If
    End Sub
    ''' =========================================================================
    ''' <summary>
    ''' Get the active trade plan for the symbol of the data passed.
    ''' </summary>
    ''' =========================================================================
    Private Function GetActiveTradePlan(
        oDP As CNSDPBase,
        ByRef bEditing As Boolean,
        ByRef bOptionFinder As Boolean,
        ByRef nCurrentStep As Integer,
        ByRef nCurrentCondition As Integer
    ) As ITradePlan
        ' This overload is a shortcut that takes the symbol fields from the data set.
        Return GetActiveTradePlan(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, bEditing, bOptionFinder, nCurrentStep, nCurrentCondition)
    End Function
    ''' =========================================================================
    ''' <summary>
    ''' Get the active trade plan for a symbol.  A plan being edited in one of
    ''' the open windows takes precedence over the cached active plans.
    ''' </summary>
    ''' =========================================================================
    Private Function GetActiveTradePlan(
        sSymbol As String,
        sCountry As String,
        sExchange As String,
        nSymbolType As enuSymbolType,
        ByRef bEditing As Boolean,
        ByRef bOptionFinder As Boolean,
        ByRef nCurrentStep As Integer,
        ByRef nCurrentCondition As Integer
    ) As ITradePlan
        Dim oTradePlan As ITradePlan = Nothing
        Dim bMatch As Boolean
        Dim colPlans As List(Of ITradePlan)
        Dim oDP As CNSDPBase
        Dim oPlan As ITradePlan

        ' In remote mode, only the remote setup window is consulted before the cache.
        If moOTUtility.Mode <> enuMode.REMOTE_MODE Then
            If moOptionFinder IsNot Nothing Then
                If moOptionFinder.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then
                    oTradePlan = moOptionFinder.GetPlan(False)
                    If oTradePlan IsNot Nothing Then
                        nCurrentStep = 0
                        nCurrentCondition = 0
                        bEditing = True
                        bOptionFinder = True
                    End If
                End If
            ElseIf moTradePlanSetup IsNot Nothing Then
                ' These window checks form an ElseIf chain, so only the first open window is
                ' consulted. If the option finder is open for a different symbol, the setup and
                ' live windows are not checked, and the lookup falls through to the cache.
                If moTradePlanSetup.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then
                    moTradePlanSetup.GetValues(oTradePlan, Nothing)
                    moTradePlanSetup.GetCurrentSelections(nCurrentStep, nCurrentCondition)
                    bEditing = True
                End If
            ElseIf moTradePlanLive IsNot Nothing Then
                If moTradePlanLive.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then
                    moTradePlanLive.GetValues(oTradePlan, Nothing)
                    moTradePlanLive.GetCurrentSelections(nCurrentStep, nCurrentCondition)
                    bEditing = True
                End If
            End If
        ElseIf moTradePlanRemote IsNot Nothing AndAlso moTradePlanRemote.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then
            moTradePlanRemote.GetValues(0, oTradePlan)
            bEditing = True
        End If

        If oTradePlan Is Nothing Then
            If moActiveCache.Contains(sSymbol, sCountry, sExchange, nSymbolType) Then
                oTradePlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)
            End If
            ' Only for symbols that are not futures or cash commodities, a cached spread
            ' plan can match through either leg of its daily paired data set.
            If oTradePlan Is Nothing AndAlso nSymbolType <> enuSymbolType.enuSymbolTypeCommodity AndAlso nSymbolType <> enuSymbolType.enuSymbolTypeFuture Then
                colPlans = moActiveCache.PlansByTemplateTarget(ITradePlanTemplate.enuTemplateTarget.enuSpreads)
                For Each oPlan In colPlans
                    ' Paired data is always looked up at daily periodicity, compression 1,
                    ' whatever the plan's own periodicity is.
                    oDP = moDataManager.GetDP(oPlan.Symbol, oPlan.Country, oPlan.Exchange, oPlan.SymbolType, enuPeriodicity.enuPeriodDaily, 1)
                    If oDP IsNot Nothing Then
                        ' Each field may match either pair leg on its own. A symbol matching leg 1
                        ' and a country matching leg 2 still count as a match, so legs with the
                        ' same symbol on different exchanges can match.
                        bMatch = oDP.PairDP1.Symbol.CompareTo(sSymbol) = 0 OrElse oDP.PairDP2.Symbol.CompareTo(sSymbol) = 0
                        bMatch = bMatch AndAlso (oDP.PairDP1.Country.CompareTo(sCountry) = 0 OrElse oDP.PairDP2.Country.CompareTo(sCountry) = 0)
                        bMatch = bMatch AndAlso (oDP.PairDP1.Exchange.CompareTo(sExchange) = 0 OrElse oDP.PairDP2.Exchange.CompareTo(sExchange) = 0)
                        bMatch = bMatch AndAlso (oDP.PairDP1.SymbolType.CompareTo(nSymbolType) = 0 OrElse oDP.PairDP2.SymbolType.CompareTo(nSymbolType) = 0)
                        If bMatch Then
                            oTradePlan = oPlan
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        Return oTradePlan
    End Function
#End Region

#Region "Plan Lookups"
    ''' =========================================================================
    ''' <summary>
    ''' A plan is active from the moment it is cached until it completes; a
    ''' completed plan stays cached until ClearCompletedPlan removes it.
    ''' </summary>
    ''' =========================================================================
    Private Function HasActiveTradePlan(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Boolean Implements ITradePlanManager.HasActiveTradePlan
        Dim oTradePlan As ITradePlan = Nothing

        If moActiveCache IsNot Nothing Then oTradePlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)
        Return oTradePlan IsNot Nothing AndAlso Not oTradePlan.Completed
    End Function

    ''' <summary>
    ''' The cached plans of the account (name compared without regard to case), either the
    ''' running ones or the completed ones.
    ''' </summary>
    Private Function AccountPlans(sAccountName As String, bCompleted As Boolean) As List(Of ITradePlan)
        If moActiveCache Is Nothing Then Return New List(Of ITradePlan)
        Return moActiveCache.CachedPlans.FindAll(Function(oTradePlan As ITradePlan) oTradePlan.Completed = bCompleted AndAlso
                                                     StrComp(oTradePlan.AccountName, sAccountName, CompareMethod.Text) = 0)
    End Function

    Private Function NumActiveTradeplans(sAccountName As String) As Integer Implements ITradePlanManager.NumActiveTradeplans
        Return AccountPlans(sAccountName, False).Count
    End Function

    Private Function ActiveTradeplanSymbols(sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer Implements ITradePlanManager.ActiveTradeplanSymbols
        Dim colPlans As List(Of ITradePlan) = AccountPlans(sAccountName, False)
        Dim nIndex As Integer

        ReDim asSymbols(colPlans.Count - 1), asCountries(colPlans.Count - 1), asExchanges(colPlans.Count - 1), anSymbolTypes(colPlans.Count - 1)
        For nIndex = 0 To colPlans.Count - 1
            asSymbols(nIndex) = colPlans(nIndex).Symbol
            asCountries(nIndex) = colPlans(nIndex).Country
            asExchanges(nIndex) = colPlans(nIndex).Exchange
            anSymbolTypes(nIndex) = colPlans(nIndex).SymbolType
        Next
        Return colPlans.Count
    End Function

    Private Function ActiveTradePlan(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlan
        Dim oTradePlan As ITradePlan

        If Not HasActiveTradePlan(sSymbol, sCountry, sExchange, nSymbolType) Then Return Nothing
        oTradePlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)
        If StrComp(oTradePlan.AccountName, sAccountName, CompareMethod.Text) <> 0 Then Return Nothing
        Return oTradePlan
    End Function

    Private Function ActiveTradePlanClone(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlanClone
        Return CloneTradePlan(ActiveTradePlan(sAccountName, sSymbol, sCountry, sExchange, nSymbolType))
    End Function

    ''' <summary>
    ''' The plan the chart shows: one being edited in a window first, else the cached one.
    ''' </summary>
    Private Function TradePlan(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.TradePlan
        Dim bEditing As Boolean, bOptionFinder As Boolean, nStep As Integer, nCondition As Integer

        If moActiveCache Is Nothing Then Return Nothing
        Return GetActiveTradePlan(sSymbol, sCountry, sExchange, nSymbolType, bEditing, bOptionFinder, nStep, nCondition)
    End Function

    Private Function CompletedPlans(sAccountName As String, ByRef aoTradePlans As ITradePlan()) As Integer Implements ITradePlanManager.CompletedPlans
        Dim colPlans As List(Of ITradePlan) = AccountPlans(sAccountName, True)

        aoTradePlans = colPlans.ToArray()
        Return colPlans.Count
    End Function

    ''' =========================================================================
    ''' <summary>
    ''' The state the chart draws for the data's symbol: the plan's levels at the
    ''' last bar, the option finder's curves for a plan shown by the finder or
    ''' taken from it into the setup window, and the symbol's fulcrums.
    ''' </summary>
    ''' =========================================================================
    Private Function TradePlanState(oDP As CNSDPBase, fAdjuster As Single) As ITradePlan.TypeTradePlanState Implements ITradePlanManager.TradePlanState
        Dim tState As ITradePlan.TypeTradePlanState
        Dim oTradePlan As ITradePlan
        Dim bEditing As Boolean, bOptionFinder As Boolean
        Dim nStep As Integer, nCondition As Integer
        Dim nEndRec As Integer, dEndDate As Date, dLastClose As Double

        If mbDisposing OrElse moActiveCache Is Nothing OrElse oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return tState

        oTradePlan = GetActiveTradePlan(oDP, bEditing, bOptionFinder, nStep, nCondition)
        If bOptionFinder Then Return GetOptionFinderState(oTradePlan)
        If oTradePlan IsNot Nothing Then
            If Not bEditing Then
                nStep = oTradePlan.CurrentStep
                nCondition = 0
            End If
            moDataManager.GetLastBarInfo(oDP, nEndRec, dEndDate, dLastClose)
            tState = oTradePlan.GetStateInfo(oDP, moOTUtility.IndicatorLib, GetPositionInfo(oTradePlan, oDP), bEditing, fAdjuster,
                                             nStep, nCondition, nEndRec, dEndDate, dLastClose)
            If bEditing AndAlso mbFinderLevels AndAlso moTradePlanSetup IsNot Nothing Then
                tState.bProfitCurve = True
                tState.bLossCurve = True
                tState.fProfitCurve = mfFinderProfitLevel
                tState.fLossCurve = mfFinderLossLevel
                tState.fCurveCommissions = mfCurveCommissions
            End If
        End If
        If moFulcrumManager IsNot Nothing Then moFulcrumManager.FulcrumState(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, tState)
        Return tState
    End Function
#End Region

#Region "Plan Creation"
    ''' =========================================================================
    ''' <summary>
    ''' From a chart: opens the setup window (the order window in remote mode)
    ''' on the default template for the data's symbol.
    ''' </summary>
    ''' =========================================================================
    Private Function CreateTradePlan(oDP As CNSDPBase, nEntryRec As Integer, dEntryPrice As Double, nOrderAction As IOrder.enuOrderAction, sProfile As String, bDragging As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlan
        If mbDisposing OrElse moClient Is Nothing Then Return False
        If moOTUtility.Mode = enuMode.REMOTE_MODE Then
            Return CreateTradePlanRemoteMode(moClient.OrderSupport, oDP, nEntryRec, dEntryPrice, nOrderAction, sProfile, bDragging, sError)
        End If
        Return CreateTradePlanRealMode(moClient.OrderSupport, oDP, nEntryRec, dEntryPrice, nOrderAction, sProfile, bDragging, sError)
    End Function

    ''' =========================================================================
    ''' <summary>
    ''' Without a window: the template's long plan for a buy, its short plan
    ''' otherwise, set up for the data's symbol at the entry price, validated and
    ''' started. An empty template name takes the default template, an empty
    ''' account the client's default one, a quantity of 0 the setting's.
    ''' </summary>
    ''' =========================================================================
    Private Function CreateTradePlanAuto(oDP As CNSDPBase, nEntryRec As Integer, dEntryPrice As Double, sProfile As String, sTemplate As String, sAccountName As String, nOrderAction As IOrder.enuOrderAction, fQuantity As Single, bApplyToPosition As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanAuto
        Dim oTemplate As ITradePlanTemplate
        Dim oTradePlan As ITradePlan
        Dim nCurrentRec As Integer
        Dim bApplied As Boolean
        Dim nError As ITradePlan.enuValidationError

        If mbDisposing OrElse moClient Is Nothing Then Return False
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            sError = TL("No data is available for the symbol.")
            Return False
        End If
        If moActiveCache.Contains(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType) Then
            sError = TL("A trade plan is already active for '%1'.", oDP.Symbol)
            Return False
        End If
        If Len(sTemplate) > 0 Then
            oTemplate = TradePlanTemplate(sTemplate)
        Else
            oTemplate = DetermineTemplate(msDefaultTemplate, sProfile, oDP)
        End If
        If oTemplate Is Nothing Then
            sError = TL("Could not load trade plan template '%1'.", sTemplate)
            Return False
        End If

        If dEntryPrice <= 0 Then dEntryPrice = oDP.Close(nEntryRec)
        If nOrderAction = IOrder.enuOrderAction.enuBuy Then
            oTradePlan = oTemplate.LongPlan
        Else
            oTradePlan = oTemplate.ShortPlan
        End If
        SetupTradePlan(oTradePlan, oDP, False, dEntryPrice, nOrderAction, nCurrentRec)
        If Len(sAccountName) > 0 Then oTradePlan.AccountName = sAccountName
        If fQuantity > 0 Then oTradePlan.InitialQuantity = fQuantity
        If bApplyToPosition Then ApplyTradePlanToPosition(oDP, oTradePlan, bApplied)

        If Not ValidateTradePlan(oTradePlan, moClient.OrderSupport, False, True, nError, sError) Then Return False
        StartTradePlan(oTradePlan, False)
        Return True
    End Function

    ''' <summary>
    ''' bEdit opens the setup window on the plan instead of starting it.
    ''' </summary>
    Private Function CreateTradePlanFromFulcrum(oDP As CNSDPBase, nEntryRec As Integer, dEntryPrice As Double, sProfile As String, sTemplate As String, sAccountName As String, nOrderAction As IOrder.enuOrderAction, fQuantity As Single, bEdit As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanFromFulcrum
        If bEdit Then Return CreateTradePlan(oDP, nEntryRec, dEntryPrice, nOrderAction, sProfile, False, sError)
        Return CreateTradePlanAuto(oDP, nEntryRec, dEntryPrice, sProfile, sTemplate, sAccountName, nOrderAction, fQuantity, False, sError)
    End Function

    ''' <summary>
    ''' As CreateTradePlanAuto for a symbol named by text, on its daily data at the last close.
    ''' </summary>
    Private Function CreateTradePlanAutoEx(sProfile As String, sTemplate As String, sSymbol As String, sCountry As String, sAccountName As String, nOrderAction As IOrder.enuOrderAction, fQuantity As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanAutoEx
        Dim oSymbol As INSSymbol = Nothing
        Dim oDP As CNSDPBase
        Dim nEndRec As Integer, dEndDate As Date, dLastClose As Double

        If Not moOTUtility.GetSymbolInfo(sSymbol, sCountry, oSymbol) OrElse oSymbol Is Nothing Then
            sError = TL("Could not obtain symbol information for '%1'.", sSymbol)
            Return False
        End If
        oDP = moDataManager.GetDP(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, enuPeriodicity.enuPeriodDaily, 1)
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            sError = TL("Could not obtain data for symbol '%1'.", sSymbol)
            Return False
        End If
        moDataManager.GetLastBarInfo(oDP, nEndRec, dEndDate, dLastClose)
        If nEndRec < 0 Then nEndRec = oDP.NumRec - 1
        Return CreateTradePlanAuto(oDP, nEndRec, dLastClose, sProfile, sTemplate, sAccountName, nOrderAction, fQuantity, False, sError)
    End Function

    ''' =========================================================================
    ''' <summary>
    ''' Opens the live window on a copy of the symbol's running plan; the copy
    ''' replaces the plan when submitted (StartTradePlan with bLiveEdit).
    ''' </summary>
    ''' =========================================================================
    Private Function EditTradePlan(oDP As CNSDPBase, dCurrentPrice As Double, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTradePlan
        Dim oTradePlan As ITradePlan

        If mbDisposing OrElse oDP Is Nothing Then Return False
        If moTradePlanLive IsNot Nothing Then
            moTradePlanLive.WindowState = FormWindowState.Normal
            moTradePlanLive.BringToFront()
            Return False
        End If
        If Not HasActiveTradePlan(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType) Then
            sError = TL("There is no active trade plan for '%1'.", oDP.Symbol)
            Return False
        End If
        oTradePlan = CloneTradePlan(moActiveCache.GetPlan(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType))

        goMouse.Busy()
        Try
            moTradePlanEditor = New frmTradePlanEditor()
            moTradePlanLive = New frmTradePlanLive()
            moTradePlanEditor.Initialize(moClient.OrderSupport, moOTUtility, mcolAllStops, dCurrentPrice, True, moOTUtility.ActiveChartHandle)
            moTradePlanLive.Initialize(moClient.OrderSupport, moOTUtility, moTradePlanEditor, oTradePlan, oDP, moOTUtility.ActiveChartHandle)
            moTradePlanLive.Show()
        Finally
            goMouse.Done()
        End Try
        Return True
    End Function
#End Region

#Region "Plan Closing"
    ''' =========================================================================
    ''' <summary>
    ''' Removes the symbol's completed plan from the cache, with the orders it
    ''' left working, and stops its ticks.
    ''' </summary>
    ''' =========================================================================
    Private Sub ClearCompletedPlan(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) Implements ITradePlanManager.ClearCompletedPlan
        Dim oTradePlan As ITradePlan
        Dim sError As String = String.Empty

        If moActiveCache Is Nothing Then Exit Sub
        oTradePlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)
        If oTradePlan Is Nothing OrElse Not oTradePlan.Completed Then Exit Sub

        moClient.CancelOrdersByUnderlyer(oTradePlan.AccountName, sSymbol, sCountry, sExchange, nSymbolType, sError)
        moActiveCache.Remove(sSymbol, sCountry, sExchange, nSymbolType)
        moDataManager.UnNotifyTicks(sSymbol, sCountry, sExchange, nSymbolType, Me)
        moOTUtility.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>
    ''' Closes the windows editing a plan of the symbol, as their own close would.
    ''' </summary>
    Private Sub CloseEditSession(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) Implements ITradePlanManager.CloseEditSession
        If moTradePlanSetup IsNot Nothing AndAlso moTradePlanSetup.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then moTradePlanSetup_SessionClosed()
        If moTradePlanLive IsNot Nothing AndAlso moTradePlanLive.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then moTradePlanLive_SessionClosed()
        If moTradePlanRemote IsNot Nothing AndAlso moTradePlanRemote.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then
            moTradePlanRemote.Close()
            moTradePlanRemote = Nothing
        End If
        CloseOptionFinder(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Private Sub CloseAnyEditSession() Implements ITradePlanManager.CloseAnyEditSession
        If moTradePlanSetup IsNot Nothing Then moTradePlanSetup_SessionClosed()
        If moTradePlanLive IsNot Nothing Then moTradePlanLive_SessionClosed()
        If moTradePlanRemote IsNot Nothing Then
            moTradePlanRemote.Close()
            moTradePlanRemote = Nothing
        End If
        If moOptionFinder IsNot Nothing Then moOptionFinder.Close()
    End Sub

    ''' =========================================================================
    ''' <summary>
    ''' Takes the plan off the symbol and leaves its position open: the plan's
    ''' working orders are cancelled and the plan is deleted.
    ''' </summary>
    ''' =========================================================================
    Private Function UnapplyTradePlan(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements ITradePlanManager.UnapplyTradePlan
        Dim oTradePlan As ITradePlan

        If moActiveCache Is Nothing Then Return False
        oTradePlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)
        If oTradePlan Is Nothing Then
            sError = TL("There is no trade plan applied to '%1'.", sSymbol)
            Return False
        End If
        If Not moClient.CancelOrdersByUnderlyer(oTradePlan.AccountName, sSymbol, sCountry, sExchange, nSymbolType, sError) Then Return False

        DeleteTradePlan(oTradePlan, moClient.Name)
        moActiveCache.Remove(sSymbol, sCountry, sExchange, nSymbolType)
        TransmitTradeRecall(oTradePlan.AccountName, sSymbol, sCountry, sExchange, nSymbolType)
        moOTUtility.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
        Return True
    End Function

    ''' <summary>
    ''' Closes the plan's positions (or the symbol's, without a plan) and cancels their orders.
    ''' </summary>
    Private Function CloseTradePlan(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseTradePlan
        Dim oTradePlan As ITradePlan = Nothing
        Dim bClosed As Boolean

        If moClient Is Nothing Then Return False
        If moActiveCache IsNot Nothing Then oTradePlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)
        If oTradePlan IsNot Nothing Then
            bClosed = CloseAllPlanPositions(oTradePlan, sError)
        Else
            bClosed = CloseSymbolPositions(sSymbol, sCountry, sExchange, nSymbolType, sError)
        End If
        moOTUtility.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
        Return bClosed
    End Function

    Private Function CloseAllTradePlans(ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlans
        Dim bClosed As Boolean = True

        If moActiveCache Is Nothing Then Return True
        ' And, not AndAlso, so every plan is closed after one fails; sError keeps the last reason.
        For Each oTradePlan As ITradePlan In moActiveCache.CachedPlans
            If Not oTradePlan.Completed Then bClosed = bClosed And CloseTradePlan(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType, sError)
        Next
        Return bClosed
    End Function

    Private Function CloseAllTradePlansInAccount(sAccount As String, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlansInAccount
        Dim bClosed As Boolean = True

        For Each oTradePlan As ITradePlan In AccountPlans(sAccount, False)
            bClosed = bClosed And CloseTradePlan(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType, sError)
        Next
        Return bClosed
    End Function
#End Region

#Region "Template Editing"
    Private Function EditTemplate(sTemplate As String, bFulcrum As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTemplate
        Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)

        If oTemplate Is Nothing Then
            sError = TL("Could not load trade plan template '%1'.", sTemplate)
            Return False
        End If
        If Not EditTemplate(oTemplate, bFulcrum) Then Return False
        UpdateTemplate(oTemplate)
        Return True
    End Function

    Private Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, bFulcrum As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        Return EditTemplate(oTemplate, ITradePlan.enuEntryType.enuBoth, "", bFulcrum, Nothing, False)
    End Function

    ''' =========================================================================
    ''' <summary>
    ''' The template editor as a dialog on oTemplate; on OK the edited template
    ''' and entry type come back through the ByRef arguments.
    ''' </summary>
    ''' =========================================================================
    Private Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, sStrategyName As String, bFulcrum As Boolean, delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, bBlockReadOnly As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        Dim oWinInfo As IWindowInfo = Nothing
        Dim bSaved As Boolean

        If mbDisposing OrElse oTemplate Is Nothing Then Return False
        moOTUtility.MainWindowDetails(oWinInfo)
        moTemplateEditor = New frmTemplateEditor
        moTemplateEditor.StartPosition = FormStartPosition.CenterScreen
        moTemplateEditor.Initialize(GetBaseOrderSupport, mcolAllStops, TemplateNames(), Len(sStrategyName) > 0, bFulcrum, sStrategyName, oWinInfo.Handle, delAddParam)
        moTemplateEditor.EditTemplate(oTemplate, 0, 0, False, nEntryType, True, bBlockReadOnly)
        bSaved = (moTemplateEditor.ShowDialog() = DialogResult.OK)
        If bSaved Then moTemplateEditor.GetValues(oTemplate, nEntryType)
        moTemplateEditor.Dispose()
        moTemplateEditor = Nothing
        Return bSaved
    End Function
#End Region

#Region "Chevron Adjustments"
    ''' =========================================================================
    ''' <summary>
    ''' The order a chevron stands for, in the plan the chart shows; Nothing when
    ''' the indexes are out of the plan.
    ''' </summary>
    ''' =========================================================================
    Private Function ChevronOrder(oTradePlan As ITradePlan, nStep As Integer, nCondition As Integer, nOrder As Integer) As ITradePlanOrder
        If oTradePlan Is Nothing OrElse nStep < 0 OrElse nStep >= oTradePlan.NumSteps Then Return Nothing
        If nCondition < 0 OrElse nCondition >= oTradePlan.Steps(nStep).NumConditions Then Return Nothing
        With oTradePlan.Steps(nStep).Conditions(nCondition)
            If nOrder < 0 OrElse nOrder >= .Orders.Count Then Return Nothing
            Return .Orders(nOrder)
        End With
    End Function

    ''' =========================================================================
    ''' <summary>
    ''' While a chevron is dragged the order's level follows it as a price; the
    ''' level it had first is kept in AdjustedOffset for RevertAdjustedLevels.
    ''' bStopPrice moves the stop price of an order with both prices.
    ''' </summary>
    ''' =========================================================================
    Private Sub AdjustOrder(oDP As CNSDPBase, nStep As Integer, nCondition As Integer, nOrder As Integer, dLevel As Double, bStopPrice As Boolean) Implements ITradePlanManager.AdjustOrder
        Dim bEditing As Boolean, bOptionFinder As Boolean, nIndex As Integer
        Dim oOrder As ITradePlanOrder
        Dim bLimit As Boolean

        oOrder = ChevronOrder(GetActiveTradePlan(oDP, bEditing, bOptionFinder, nIndex, nIndex), nStep, nCondition, nOrder)
        If oOrder Is Nothing Then Exit Sub
        bLimit = IsLimitOrder(oOrder.OrderType) AndAlso Not (bStopPrice AndAlso IsStopOrder(oOrder.OrderType))
        If Not oOrder.Adjusting Then
            oOrder.AdjustedOffset = If(bLimit, oOrder.LimitOffset, oOrder.StopOffset)
            oOrder.Adjusting = True
        End If
        If bLimit Then
            oOrder.LimitOffset = dLevel
            oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
        Else
            oOrder.StopOffset = dLevel
            oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
        End If
        moOTUtility.RefreshChart(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
    End Sub

    ''' =========================================================================
    ''' <summary>
    ''' Drops the chevron: a submitted order of a running plan is replaced at the
    ''' broker at the new level (put back as it was when that fails); a plan in
    ''' the setup or live window gets the level into the window.
    ''' </summary>
    ''' =========================================================================
    Private Function ReplaceOrder(oDP As CNSDPBase, nStep As Integer, nCondition As Integer, nOrder As Integer, dLevel As Double, bStopPrice As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceOrder
        Dim bEditing As Boolean, bOptionFinder As Boolean, nIndex As Integer
        Dim oTradePlan As ITradePlan
        Dim oOrder As ITradePlanOrder
        Dim nEndRec As Integer, dEndDate As Date, dLastClose As Double

        oTradePlan = GetActiveTradePlan(oDP, bEditing, bOptionFinder, nIndex, nIndex)
        oOrder = ChevronOrder(oTradePlan, nStep, nCondition, nOrder)
        If oOrder Is Nothing Then Return False
        AdjustOrder(oDP, nStep, nCondition, nOrder, dLevel, bStopPrice)

        If bEditing Then
            oOrder.Adjusting = False
            If moTradePlanSetup IsNot Nothing Then
                moTradePlanSetup.SetupTradePlan(oTradePlan, True, moTradePlanSetup.CopyLongPlan, moTradePlanSetup.DirectionLocked)
            ElseIf moTradePlanLive IsNot Nothing Then
                moTradePlanLive.SetupTradePlan(oTradePlan, moTradePlanLive.CopyLongPlan)
            End If
            Return True
        End If

        If oOrder.OrderSubmitted AndAlso Not oOrder.OrderFilled Then
            moDataManager.GetLastBarInfo(oDP, nEndRec, dEndDate, dLastClose)
            If Not ProcessOrder(oTradePlan.AccountName, oTradePlan.InitialQuantity, nEndRec, oTradePlan.GetRecentOrderLevel(oOrder.LegID, oDP, nEndRec),
                                dLastClose, nEndRec, False, False, oTradePlan.Steps(nStep).Conditions(nCondition).NextStep, oOrder, oDP) Then
                RevertAdjustedLevels(oOrder, bStopPrice)
                oOrder.Adjusting = False
                sError = TL("The order could not be replaced at the broker.")
                moOTUtility.RefreshChart(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                Return False
            End If
        Else
            oOrder.Adjusting = False
        End If
        UpdateTradePlan(moClient.Name, oTradePlan)
        Return True
    End Function

    ''' =========================================================================
    ''' <summary>
    ''' While a virtual stop's chevron is dragged, its level follows it (the level
    ''' it had first is kept in AdjustedOffset); for the option finder's plan the
    ''' finder's loss level moves instead.
    ''' </summary>
    ''' =========================================================================
    Private Sub AdjustStop(oDP As CNSDPBase, nStep As Integer, nCondition As Integer, bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single) Implements ITradePlanManager.AdjustStop
        Dim bEditing As Boolean, bOptionFinder As Boolean, nIndex As Integer
        Dim oTradePlan As ITradePlan

        oTradePlan = GetActiveTradePlan(oDP, bEditing, bOptionFinder, nIndex, nIndex)
        If bOptionFinder Then
            moOptionFinder.UpdatingLossLevel = True
            moOptionFinder.AdjustLossLevel(fStopLevel)
            moOptionFinder.UpdatingLossLevel = False
        ElseIf oTradePlan IsNot Nothing AndAlso nStep >= 0 AndAlso nStep < oTradePlan.NumSteps AndAlso
               nCondition >= 0 AndAlso nCondition < oTradePlan.Steps(nStep).NumConditions Then
            With oTradePlan.Steps(nStep).Conditions(nCondition)
                If Not .Adjusting Then
                    .AdjustedOffset = .CurrentLevel
                    .Adjusting = True
                End If
                If bThreshold Then fThreshold = fStopLevel
                .CurrentLevel = fStopLevel
                .NextLevel = fStopLevel
            End With
        End If
        moOTUtility.RefreshChart(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
    End Sub

    ''' =========================================================================
    ''' <summary>
    ''' Drops a virtual stop's chevron. A stop has to stay on the loss side of
    ''' the last close (below it for a long plan, above it for a short one);
    ''' otherwise its level is put back. A running plan is saved and processed
    ''' so orders riding the stop follow it.
    ''' </summary>
    ''' =========================================================================
    Private Function ReplaceStop(oDP As CNSDPBase, nStep As Integer, nCondition As Integer, bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceStop
        Dim bEditing As Boolean, bOptionFinder As Boolean, nIndex As Integer
        Dim oTradePlan As ITradePlan
        Dim nEndRec As Integer, dEndDate As Date, dLastClose As Double

        AdjustStop(oDP, nStep, nCondition, bThreshold, fThreshold, fStopLevel)
        oTradePlan = GetActiveTradePlan(oDP, bEditing, bOptionFinder, nIndex, nIndex)
        If bOptionFinder Then Return True
        If oTradePlan Is Nothing OrElse nStep < 0 OrElse nStep >= oTradePlan.NumSteps OrElse
           nCondition < 0 OrElse nCondition >= oTradePlan.Steps(nStep).NumConditions Then Return False

        moDataManager.GetLastBarInfo(oDP, nEndRec, dEndDate, dLastClose)
        With oTradePlan.Steps(nStep).Conditions(nCondition)
            If (oTradePlan.LongSide AndAlso fStopLevel >= dLastClose) OrElse (Not oTradePlan.LongSide AndAlso fStopLevel <= dLastClose) Then
                .CurrentLevel = .AdjustedOffset
                .NextLevel = .AdjustedOffset
                .Adjusting = False
                sError = TL("The stop must stay below the last price for a long plan and above it for a short plan.")
                moOTUtility.RefreshChart(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                Return False
            End If
            .Adjusting = False
            .PriorDateModified = .DateModified
            .DateModified = dEndDate
        End With
        If Not bEditing Then
            UpdateTradePlan(moClient.Name, oTradePlan)
            ProcessPlan(oTradePlan, oDP, dLastClose)
        End If
        Return True
    End Function
#End Region

End Class
