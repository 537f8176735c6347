' Manages trade plan templates and keeps applied plans in line with stops, accounts and broker
' state. The shared stop list mcolAllStops is rebuilt by UpdateSDKCollections, and every clone and
' binary read resolves stops against it. Template lookups read only the name-keyed gcolTemplates
' cache, which CacheTemplates reloads and UpdateTemplateInCache adjusts one entry at a time. Plans
' applied to charts live in moActiveCache; removal by account and SynchTradePlans both collect
' plans first and remove them from that cache afterwards, refreshing each affected chart.
' Form-based entry points open the template manager or editor with the main window as owner.
Imports System.IO
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTBrokerageUI70

Partial Public Class CTradePlanManager
    Implements ITradePlanManager
    Implements IOrderEventsNotify
    Implements IPositionEventsNotify
    Implements IOTDataNotifyTicks
    Implements INSAnalyzeNotify

#Region " Class Variables "

    Private mbFlag As Boolean

#End Region

#Region " ITradePlanManager Methods "

    ''' <summary>
    ''' Works out one stop condition of one plan step against the series and shows the computed stop
    ''' price, value and level in a new details form. It does this only when the series has records,
    ''' the manager is not disposing and the plan is not final. Nothing is shown if the plan is
    ''' completed, the condition has no stop, or the stop is not price based.
    ''' </summary>
    Private Sub IfcShowStopDetails(ByVal oDP As CNSDPBase, _
            ByVal nStep As Integer, ByVal nStopIndex As Integer) Implements ITradePlanManager.ShowStopDetails

        Dim oTP As ITradePlan = Nothing, bIsFinal As Boolean, bIsActive As Boolean
        Dim dStopPrice As Double, dStopValue As Double, sngStopLevel As Single
        Dim nRecent As Integer, dRecentPrice As Single
        Dim oDetails As frmVirtualStopDetails

        If (oDP IsNot Nothing) Then
            If (oDP.NumRec > 0) Then
                If mbDisposing = False Then
                    ' GetActiveTradePlan also fills bIsFinal and bIsActive by reference; only
                    ' bIsFinal is used below.
                    oTP = GetActiveTradePlan(oDP, bIsFinal, bIsActive, -1, -1)
                    If (bIsFinal = False) Then
                        ' A plan held in the active cache for the same symbol, country, exchange
                        ' and symbol type replaces the one returned above.
                        If moActiveCache.Contains(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType) Then
                            oTP = moActiveCache.GetPlan(oDP.Symbol, oDP.Country, _
                                oDP.Exchange, oDP.SymbolType)
                        End If
                        If (oTP IsNot Nothing) Then
                            If (oTP.Completed = False) Then
                                Dim oPosInfo() As CPositionInfo = GetPositionInfo(oTP, oDP)
                                Dim nUnderlyerID As Integer = oTP.UnderlyerLegID
                                ' nStep and nStopIndex are used directly as indexes, with no range
                                ' check in this method.
                                With oTP.Steps(nStep).Conditions.Item _
                                        (nStopIndex)
                                If (.Stop Is Nothing = False) Then
                                    If (.Stop.PriceBased = True) Then
                                        Dim nIndex As Integer
                                        Dim dLast As Date
                                        Dim dLastPrice As Double
                                        Dim nStartIndex As Integer

                                        ' Fills nRecent with the last record index, along with
                                        ' that bar's date and price.
                                        moDataManager.GetLastBarInfo(oDP, nRecent, dLast, dLastPrice)
                                        nStartIndex = VTBrokerageUtility70.COrderUtils.FindRecordByDate(oDP, oTP.Steps(nStep).StartDate)
                                        ' If the step's start date is not found in the series, the
                                        ' search returns a negative index and the test starts at
                                        ' the last record. For example, a step that started before
                                        ' the first loaded bar is tested from nRecent only.
                                        If (nStartIndex < 0) Then nStartIndex = nRecent
                                        ' The recent order level is narrowed to Single before it
                                        ' is passed on.
                                        dRecentPrice = CSng(oTP.GetRecentOrderLevel(nUnderlyerID, oDP, nRecent))
                                        ' dStopPrice, dStopValue and sngStopLevel are passed here
                                        ' and then displayed by the form below, so their values
                                        ' come from this test.
                                        .TestTickStop(oDP, moOTUtility.IndicatorLib, _
                                            oTP.LongSide, nStartIndex, dRecentPrice, _
                                            dLastPrice, Nothing, Nothing, oPosInfo, _
                                            nRecent, dStopPrice, dStopValue, sngStopLevel, _
                                            .StopAlwaysActive, nIndex)
                                        ' A new details form is created on each call; no reference
                                        ' to it is kept.
                                        oDetails = New frmVirtualStopDetails
                                        oDetails.ShowStopDetails(.Stop.Name, dStopPrice, dStopValue, sngStopLevel)
                                    End If
                                End If
                                End With
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates all Trade Plan with the latest stop collection from the SDK.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateSDKCollections() Implements ITradePlanManager.UpdateSDKCollections

        Dim colStops As SortedList
        Dim nIndex As Int32
        Dim oStop As CStopBase
        Dim oTP As ITradePlan

        ' The progress text stays set while the stops are rebuilt and is cleared at the end of the
        ' method.
        goProcess.ProcessMajor = TL("Updating stops in trade plans.")
        colStops = moOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)
        ' The shared stop list is emptied and rebuilt, so stops that no longer exist in the SDK
        ' collection drop out.
        mcolAllStops.Clear()
        For nIndex = 0 To colStops.Count - 1
            ' A temporary stop is created from each entry's value only to test whether it
            ' compiles. Compiled entries are kept under their SDK key, and each instance is
            ' disposed after the test.
            oStop = moOTUtility.CreateStop(CStr(colStops.GetByIndex(nIndex)))
            If oStop IsNot Nothing Then
                If oStop.Compiled = True Then
                    mcolAllStops.Add(colStops.GetKey(nIndex), colStops.GetByIndex(nIndex))
                End If
                oStop.Dispose()
            End If
        Next

        'Update all cached plans. This will take care of the Trade Plans applied on the chart.
        If moActiveCache Is Nothing = False Then
            ' Only cached plans whose conditions changed are saved, and they are saved under the
            ' current client's name.
            For Each oTP In moActiveCache.CachedPlans
                'CreateStop updates local instances of all stop in the Trade Plan.
                If (oTP.EnsureConditions(mcolAllStops, moOTUtility) = True) Then
                    UpdateTradePlan(moClient.Name, oTP)
                End If
            Next
        End If
        'Update Trade Plans on any other screen.
        If Me.moTradePlanSetup Is Nothing = False Then
            ' GetValues fills oTP by reference from the setup form, reusing the loop variable. The
            ' form is refreshed after its plan's conditions are reconciled.
            Me.moTradePlanSetup.GetValues(oTP, Nothing)
            'CreateStop updates local instances of all stop in the Trade Plan.
            oTP.EnsureConditions(mcolAllStops, moOTUtility)
            Me.moTradePlanSetup.RefreshPlanView()
        End If
        If Me.moTradePlanLive Is Nothing = False Then
            ' Same steps as for the setup form, applied to the live plan form.
            Me.moTradePlanLive.GetValues(oTP, Nothing)
            'CreateStop updates local instances of all stop in the Trade Plan.
            oTP.EnsureConditions(mcolAllStops, moOTUtility)
            Me.moTradePlanLive.RefreshPlanView()
        End If
        If Me.moTradePlanEditor Is Nothing = False Then
            ' The editor reconciles its own plan with the new stop list.
            Me.moTradePlanEditor.UpdateSDKCollections(mcolAllStops, moOTUtility)
        End If
        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Deletes every stored plan for the account with a parameterized DAO delete query. It then
    ''' drops the matching plans from the active cache and refreshes their charts.
    ''' </summary>
    Private Sub IfcRemovePlansByAccount(ByVal sAccountName As String) _
            Implements ITradePlanManager.RemovePlansByAccount

        Dim sSQL As String
        Dim oQuery As dao.QueryDef
        Dim soSymbols() As String = Nothing, soCountries() As String = Nothing
        Dim soExchanges() As String = Nothing, suSymbolTypes() As enuSymbolType = Nothing
        Dim nIndex As Integer, nTPNum As Integer
        Dim oTP As ITradePlan

        sSQL = "PARAMETERS [pAccountName] Text ( 255 ); " & _
                "Delete From [TradePlans] Where [AccountName] = [pAccountName]"
        oQuery = moBrokerageDB.CreateQueryDef("", sSQL)
        oQuery.Parameters("pAccountName").Value = sAccountName
        oQuery.Execute()
        oQuery.Close()

        ' The cache keys are copied into parallel arrays and the plans are removed in a second
        ' loop, so the cache is not changed while it is being enumerated.
        For Each oTP In moActiveCache.CachedPlans
            ' The account name match ignores case.
            If StrComp(oTP.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                ' Each match grows every array by one element, so nTPNum is always the count of
                ' matches. For example, two matching plans give arrays of length 2 and nTPNum = 2.
                ReDim Preserve soSymbols(nTPNum), soCountries(nTPNum), soExchanges(nTPNum)
                ReDim Preserve suSymbolTypes(nTPNum)
                soSymbols(nTPNum) = oTP.Symbol
                soCountries(nTPNum) = oTP.Country
                soExchanges(nTPNum) = oTP.Exchange
                suSymbolTypes(nTPNum) = oTP.SymbolType
                nTPNum += 1
            End If
        Next
        ' With no matches nTPNum is 0, so this loop runs zero times and the arrays, still Nothing,
        ' are never read.
        For nIndex = 0 To nTPNum - 1
            moActiveCache.Remove(soSymbols(nIndex), soCountries(nIndex), soExchanges(nIndex), suSymbolTypes(nIndex))
            moOTUtility.RefreshChart(soSymbols(nIndex), soCountries(nIndex), soExchanges(nIndex), suSymbolTypes(nIndex))
        Next

    End Sub

    ''' <summary>
    ''' Opens the template manager form, paired with a template editor, listing clones of all cached
    ''' templates and marking the default template. It returns True once the form is shown. During
    ''' disposal it does nothing and returns the default False without setting sError.
    ''' </summary>
    Private Function IfcManageTemplates(ByVal bModal As Boolean, ByRef sError As String) _
            As Boolean Implements ITradePlanManager.ManageTemplates

        Dim moWinInfo As IWindowInfo
        Dim moOrderSupport As IOrderSupport
        Dim colAccounts As New List(Of String)
        Dim colTemplates As List(Of ITradePlanTemplate)
        Dim oTemplate As ITradePlanTemplate

        If mbDisposing = False Then
            ' Pending window messages are processed before the busy cursor is set and the forms
            ' are built.
            goProcess.DoEvents(False)
            goMouse.Busy()
            ' Order support comes from the client when there is one, otherwise from the base order
            ' support.
            If moClient Is Nothing = False Then
                moOrderSupport = moClient.OrderSupport
            Else
                moOrderSupport = COrderUtils.GetBaseOrderSupport
            End If
            colTemplates = Me.Templates()
            For Each oTemplate In colTemplates
                ' The editor receives the existing template names, gathered into this list.
                colAccounts.Add(oTemplate.TemplateName)
            Next
            ' moWinInfo is filled by reference; its Handle is the owner window for both forms.
            moOTUtility.MainWindowDetails(moWinInfo)

            'Open Template Manager.
            Me.moTemplateManager = New frmTemplateManager
            Me.moTemplateEditor = New frmTemplateEditor
            Me.moTemplateManager.StartPosition = FormStartPosition.CenterScreen
            Me.moTemplateEditor.Initialize(moOrderSupport, mcolAllStops, colAccounts, False, False, "", moWinInfo.Handle, Nothing)
            Me.moTemplateManager.Initialize(moTemplateEditor, False, moWinInfo.Handle)
            Me.moTemplateManager.UpdateTemplateList(colTemplates, msDefaultTemplate)
            ' The busy cursor is restored before showing, because ShowDialog in modal mode does
            ' not return until the form closes.
            goMouse.Done()
            If bModal = True Then
                Me.moTemplateManager.ShowDialog()
            Else
                ' In non-modal mode both forms stay referenced by the moTemplateManager and
                ' moTemplateEditor fields after this returns.
                Me.moTemplateManager.Show()
            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' Rejects a missing template, an empty name, or a name already in the cache, returning False
    ''' with a translated sError. Otherwise it updates or creates the template file, depending on
    ''' whether the file already exists. During disposal it returns the default False.
    ''' </summary>
    Private Function IfcSaveTemplate(ByVal oTemplate As ITradePlanTemplate, _
            ByRef sError As String) As Boolean _
            Implements ITradePlanManager.SaveTemplate

        Dim colExisting As List(Of String)
        Dim oFileInfo As System.IO.FileInfo

        If mbDisposing = False Then
            If oTemplate Is Nothing Then
                sError = TL("Template object is not set!")
                Return False
            Else
                If oTemplate.TemplateName Is Nothing OrElse oTemplate.TemplateName.Length = 0 Then
                    sError = TL("No template name specified on the template object!")
                    Return False
                Else
                    colExisting = Me.TemplateNames()
                    ' List(Of String).Contains compares names with case, so a name that differs
                    ' only in letter case is not rejected here.
                    If colExisting.Contains(oTemplate.TemplateName) Then
                        sError = TL("A trade plan template already exists for the name '%1'.", oTemplate.TemplateName)
                        Return False
                    Else
                        ' The file name is TemplatePath, the template name and TemplateExtension
                        ' joined with no separator added, so any separator must already end
                        ' TemplatePath.
                        oFileInfo = New System.IO.FileInfo(CTradePlanUtils.TemplatePath & _
                                                           oTemplate.TemplateName & _
                                                           CTradePlanUtils.TemplateExtension)
                        ' This point is reached only for names not in the cache, so the update
                        ' branch runs only when a file exists that the cache does not hold.
                        If oFileInfo.Exists = True Then
                            'We are updating the existing template.
                            UpdateTemplate(oTemplate)
                        Else
                            'The save file does not exist (we are saving it for the first time).
                            SaveNewTemplate(oTemplate)
                        End If
                        Return True
                    End If
                End If
            End If
        End If

    End Function

    Private Function IfcEmptyTemplate() As ITradePlanTemplate _
            Implements ITradePlanManager.EmptyTemplate

        Dim oTemplate As New CTradePlanTemplate

        Return oTemplate

    End Function

    ''' <summary>
    ''' Builds a default template and opens it in a modal editor, then disposes of the editor and
    ''' returns True. The long plan has an initial quantity of 100 and two steps. The first step has
    ''' one order condition holding a market, day, no-action order with the default route and
    ''' quantity. The second step is an empty post step.
    ''' </summary>
    Private Function IfcCreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, _
            ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTemplate

        Dim oTemplate As ITradePlanTemplate = New CTradePlanTemplate
        Dim oTP As ITradePlan = New CTradePlan
        Dim oStep As ITradeStep = New CTradeStep
        Dim oCond As ITradeCondition = New CTradeCondition
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder
        Dim oPostStep As ITradeStep = New CTradeStep
        Dim colTemplates As List(Of String)
        Dim moWinInfo As IWindowInfo
        Dim moOrderSupport As IOrderSupport

        If mbDisposing = False Then
            moOrderSupport = COrderUtils.GetBaseOrderSupport
            'Initialize the Trade Plan object.
            oTP.InitialQuantity = 100
            oCond.ConditionType = ITradeCondition.enuConditionType.enuOrder
            ' The condition's next step is 1, and the plan receives exactly two steps below: the
            ' entry step and then the post step.
            oCond.NextStep = 1
            oOrder.OrderType = IOrder.enuOrderType.enuMarket
            oOrder.OrderTIF = IOrder.enuTimeInForce.enuDay
            oOrder.OrderRoute = moOrderSupport.DefaultRoute
            oOrder.QuantityPercent = COrderUtils.DefaultQuantity
            oOrder.OrderAction = IOrder.enuOrderAction.enuNoAction
            oCond.Orders.Add(oOrder)
            oStep.AddCondition(oCond)
            oTP.AddTradeStep(oStep)
            oTP.AddTradeStep(oPostStep)
            oTemplate.LongPlan = oTP
            ' The short plan is made as a clone of the finished long plan against the current stop
            ' list, instead of reusing the same object.
            oTemplate.ShortPlan = oTP.Clone(mcolAllStops, moOTUtility)
            ' The current template names go to the editor alongside the new template.
            colTemplates = Me.TemplateNames

            'Open Template Editor.
            moOTUtility.MainWindowDetails(moWinInfo)
            moTemplateEditor = New frmTemplateEditor
            moTemplateEditor.StartPosition = FormStartPosition.CenterScreen
            moTemplateEditor.Initialize(moOrderSupport, mcolAllStops, _
                colTemplates, False, False, "", moWinInfo.Handle, Nothing)
            moTemplateEditor.EditTemplate(oTemplate, 0, 0, True, ITradePlan.enuEntryType.enuBoth, True, False)
            moTemplateEditor.ShowDialog()
            ' Unlike ManageTemplates, the editor is disposed and its field cleared once the dialog
            ' closes.
            moTemplateEditor.Dispose()
            moTemplateEditor = Nothing

            Return True
        End If

    End Function

    ''' <summary>
    ''' Caches all templates of the current client.
    ''' </summary>
    ''' <remarks>This method should be called on client change, when the Business object is removed from its parent
    ''' form and when another client is added to the same business object.</remarks>
    Private Sub CacheTemplates() Implements ITradePlanManager.CacheTemplates

        Dim colTemplates As List(Of ITradePlanTemplate)
        Dim oTemplate As ITradePlanTemplate

        ' The busy cursor is restored in Finally even if loading throws. The cache is cleared
        ' first, so a failure leaves it empty or partly filled.
        goMouse.Busy()
        Try
            gcolTemplates.Clear()
            colTemplates = Me.LoadTemplates()
            For Each oTemplate In colTemplates
                ' Entries are keyed by template name, and Add here does not first check for an
                ' existing key, unlike UpdateTemplateInCache.
                gcolTemplates.Add(oTemplate.TemplateName, oTemplate)
            Next
        Finally
            goMouse.Done()
        End Try

    End Sub

    ''' <summary>
    ''' Inserts or replaces the cache entry for the name, and does nothing if the cache has not been
    ''' created. The object passed in is stored as it is, not cloned, while the readers below hand
    ''' out clones.
    ''' </summary>
    Private Sub UpdateTemplateInCache(ByVal sTemplateName As String, _
            ByVal oTemplate As ITradePlanTemplate) _
            Implements ITradePlanManager.UpdateTemplateInCache

        If gcolTemplates Is Nothing = True Then Exit Sub
        If gcolTemplates.ContainsKey(sTemplateName) = True Then
            gcolTemplates.Item(sTemplateName) = oTemplate
        Else
            gcolTemplates.Add(sTemplateName, oTemplate)
        End If

    End Sub

    ''' <summary>
    ''' Returns every cached template name in the cache's enumeration order. Unlike
    ''' UpdateTemplateInCache, this does not check the cache for Nothing.
    ''' </summary>
    Private Function TemplateNames() As System.Collections.Generic.List(Of String) _
            Implements ITradePlanManager.TemplateNames

        Dim colNames As New List(Of String)
        Dim oTemplate As ITradePlanTemplate

        For Each oTemplate In gcolTemplates.Values
            colNames.Add(oTemplate.TemplateName)
        Next
        Return colNames

    End Function

    ''' <summary>
    ''' Returns only the names of cached templates whose Target equals nTarget; the result is empty
    ''' when none match.
    ''' </summary>
    Private Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) _
            As System.Collections.Generic.List(Of String) Implements ITradePlanManager.TemplateNames

        Dim colNames As New List(Of String)
        Dim oTemplate As ITradePlanTemplate

        For Each oTemplate In gcolTemplates.Values
            If oTemplate.Target = nTarget Then
                colNames.Add(oTemplate.TemplateName)
            End If
        Next
        Return colNames

    End Function

    ''' <summary>
    ''' Callers get clones built against the current stop list, never the cached instances, so
    ''' changing the result leaves gcolTemplates unchanged.
    ''' </summary>
    Private Function Templates() As System.Collections.Generic.List(Of ITradePlanTemplate) _
            Implements ITradePlanManager.Templates

        Dim colTemplate As New List(Of ITradePlanTemplate)
        Dim oTemplate As ITradePlanTemplate

        For Each oTemplate In gcolTemplates.Values
            colTemplate.Add(oTemplate.Clone(mcolAllStops, moOTUtility))
        Next
        Return colTemplate

    End Function

    ''' <summary>
    ''' Same as Templates, restricted to templates whose Target equals nTarget.
    ''' </summary>
    Private Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) _
        As System.Collections.Generic.List(Of ITradePlanTemplate) _
        Implements ITradePlanManager.Templates

        Dim colTemplate As New List(Of ITradePlanTemplate)
        Dim oTemplate As ITradePlanTemplate

        For Each oTemplate In gcolTemplates.Values
            If oTemplate.Target = nTarget Then
                colTemplate.Add(oTemplate.Clone(mcolAllStops, moOTUtility))
            End If
        Next
        Return colTemplate

    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing or empty name, or a name not in the cache; otherwise it
    ''' returns a clone of the cached template.
    ''' </summary>
    Private Function TradePlanTemplate(ByVal sTemplateName As String) _
            As ITradePlanTemplate _
                Implements ITradePlanManager.TradePlanTemplate

        If sTemplateName Is Nothing = False Then
            If sTemplateName.Length > 0 Then
                If gcolTemplates.ContainsKey(sTemplateName) = True Then
                    Return gcolTemplates.Item(sTemplateName).Clone(mcolAllStops, moOTUtility)
                End If
            End If
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Reads a template from the reader's current position, with empty identifying strings, a stock
    ''' symbol type, an invalid periodicity and 0; stops resolve against mcolAllStops.
    ''' </summary>
    Private Function IfcTemplateFromBinary(ByVal oBin As System.IO.BinaryReader) _
            As ITradePlanTemplate _
                Implements ITradePlanManager.TemplateFromBinary

        Dim oTemplate As ITradePlanTemplate

        oTemplate = New CTradePlanTemplate
        oTemplate.FromBinary("", "", "", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodInvalid, 0, "", mcolAllStops, moOTUtility, oBin)
        Return oTemplate

    End Function

    ''' <summary>
    ''' Same as TemplateFromBinary, but it reads a trade plan rather than a template.
    ''' </summary>
    Private Function IfcTradePlanFromBinary(ByVal oBin As System.IO.BinaryReader) _
            As ITradePlan _
                Implements ITradePlanManager.TradePlanFromBinary

        Dim oTP As ITradePlan

        oTP = New CTradePlan
        oTP.FromBinary("", "", "", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodInvalid, 0, "", mcolAllStops, moOTUtility, oBin)
        Return oTP

    End Function

    ''' <summary>
    ''' Reads a plan stored in an older binary format. The version label selects which reader and
    ''' writer pair runs, and unknown labels return Nothing. sVersionFrom must not be Nothing,
    ''' because ToUpper is called on it.
    ''' </summary>
    Private Function IfcTradePlanFromPriorBinary(ByVal oBin As System.IO.BinaryReader, _
            ByVal sVersionFrom As String) As ITradePlan Implements ITradePlanManager.TradePlanFromPriorBinary

        Dim oTP As ITradePlan
        Dim suBaseSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeInvalid
        Dim nPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodInvalid

        oTP = New CTradePlan
        ' Matching uses the upper-cased label and each case runs the reader named after the next
        ' label. For example, "2010 pr3h" becomes "2010 PR3H" and is read by
        ' TradePlanFromBinary2010PR3I, then passed to TradePlanToBinary2010PR3I.
        Select Case sVersionFrom.ToUpper
            Case "2007 PR2C"
                TradePlanFromBinary2007PR3A("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2007PR3A(oTP, False, Nothing)
            Case "2007 PR3D"
                TradePlanFromBinary2007PR3E("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2007PR3E(oTP, False, Nothing)
            Case "2007 PR3E"
                TradePlanFromBinary2007PR3I("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2007PR3I(oTP, False, Nothing)
            Case "2007 PR3I"
                TradePlanFromBinary2007PR3K("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2007PR3K(oTP, False, Nothing)
            Case "2007 PR3K"
                TradePlanFromBinary2010PR3G("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2010PR3G(oTP, False, Nothing)
            Case "2010 PR3G"
                TradePlanFromBinary2010PR3H("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2010PR3H(oTP, False, Nothing)
            Case "2010 PR3H"
                TradePlanFromBinary2010PR3I("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2010PR3I(oTP, False, Nothing)
            Case "2010 PR3I"
                TradePlanFromBinary2010PR3K("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2010PR3K(oTP, False, Nothing)
            Case "2010 PR3K"
                TradePlanFromBinary2010PR3L("", "", "", "", suBaseSymbolType, nPeriodicity, 1, moOTUtility, oBin, oTP)
                TradePlanToBinary2010PR3L(oTP, False, Nothing)
            Case Else
                oTP = Nothing
        End Select
        Return oTP

    End Function

    ''' <summary>
    ''' Returns Nothing when the utility object is not set or no template is given; otherwise it
    ''' returns a clone built against the current stop list.
    ''' </summary>
    Private Function IfcCloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate Implements ITradePlanManager.CloneTemplate
        If (moOTUtility Is Nothing) Then Return Nothing
        If (oTemplate Is Nothing) Then Return Nothing
        Return oTemplate.Clone(mcolAllStops, moOTUtility)
    End Function

    ''' <summary>
    ''' Same guards as CloneTemplate, applied to a trade plan.
    ''' </summary>
    Private Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan Implements ITradePlanManager.CloneTradePlan
        If (moOTUtility Is Nothing) Then Return Nothing
        If (oTradePlan Is Nothing) Then Return Nothing
        Return oTradePlan.Clone(mcolAllStops, moOTUtility)
    End Function

    ''' <summary>
    '''     Synchronize active trade plans with orders and positions in the current brokerage account 
    ''' </summary>
    ''' <remarks>
    ''' Orders do not have an associated trade plan order. They use Orders.OrderToken field to associate an order
    ''' with a trade plan. The token is stored as "<trade plan moUID>:<ITradePlanOrder moUID>". The order collection
    ''' is first checked to see if an order with the token still exists in it. If not, the held orders collection
    ''' is checked, and if having an order with the same token, that fact is documented. If the order is not in
    ''' either collection, then the trade plan is removed since the order has been removed from the broker.
    ''' </remarks>
    Private Sub SynchTradePlans() Implements ITradePlanManager.SynchTradePlans

        Dim bHasHeldOrder As Boolean
        Dim bHasPosition As Boolean, bQtyMatches As Boolean, bMissingSecurity As Boolean
        Dim nActualQty As Single, nTPQty As Single
        Dim sMsg As String
        Dim oAlert As frmAlert
        Dim oOrder As IOrder
        Dim oTP As ITradePlan
        Dim oPlanOrder As ITradePlanOrder
        Dim oStep As ITradeStep, oCondition As ITradeCondition
        Dim colDeletePlans As New ArrayList

        ' Nothing is synchronized without both a client and an active plan cache.
        If moClient Is Nothing Then Exit Sub
        If moActiveCache Is Nothing Then Exit Sub

        'Sync active plans with our records.
        For Each oTP In moActiveCache.CachedPlans
            'Check if the Trade Plan is active.
            If oTP.Started = True And oTP.Completed = False Then
                'Get current step.
                oStep = oTP.Steps.Item(oTP.CurrentStep)
                ' Only plans that are started and not completed are checked, and only the
                ' conditions of their current step.
                For Each oCondition In oStep.Conditions
                    For Each oPlanOrder In oCondition.Orders
                        'Check if each submitted order still exists in client collections.
                        If oPlanOrder.OrderFilled = False AndAlso oPlanOrder.OrderSubmitted = True AndAlso _
                                        oPlanOrder.OrderEvent <> IOrder.enuOrderEvent.enuOrderRejected Then
                            ' Held confirmations are consulted only for paper-based clients;
                            ' otherwise bHasHeldOrder stays False.
                            If moClient.PaperBased = True Then
                                bHasHeldOrder = moClient.OpenConfirmationCollection.ContainsOrder(oPlanOrder.OrderNumber)
                            End If
                            ' The order is looked up by number first, then by its token.
                            oOrder = moClient.OpenOrderCollection.Order(oPlanOrder.OrderNumber)
                            If oOrder Is Nothing Then
                                oOrder = moClient.OpenOrderCollection.OrderByToken(oPlanOrder.OrderToken)
                            End If
                            ' An order found in neither the open orders nor the held confirmations
                            ' triggers a log entry and an alert, and its plan is queued for
                            ' deletion.
                            If oOrder Is Nothing AndAlso bHasHeldOrder = False Then
                                'Plan order no longer exists in any of client's order collections.
                                CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan removed because its open order could " & _
                                    "not be found (Order Number: {2}, Order Token: {3}).", _
                                    oTP.Symbol, oTP.Exchange, oPlanOrder.OrderNumber, oPlanOrder.OrderToken), _
                                    CLogUtils.enuLogFrequency.EveryTime)
                                sMsg = TL("Trade Plan for symbol '%1' has an order that does not exist anymore.", _
                                    oTP.Symbol) & vbNewLine
                                sMsg &= TL("Please re-apply a Trade Plan.")
                                oAlert = New frmAlert
                                oAlert.ShowAlert(TL("TradePlan Mismatch!"), sMsg, -1)
                                'Delete the trade plan.
                                colDeletePlans.Add(oTP)
                            ElseIf oOrder IsNot Nothing AndAlso oPlanOrder IsNot Nothing Then
                                'Match found. Update the order's submitted price.
                                UpdateSubmittedPrice(oPlanOrder, oOrder)
                            End If
                        End If
                        ' The held flag is reset after each plan order, so one order's result does
                        ' not carry over to the next.
                        bHasHeldOrder = False
                    Next
                Next
                'Check if symbol-type Trade Plans still match broker's position.
                If colDeletePlans.Contains(oTP) = False Then
                    ' PositionMatchesTP fills the three flags by reference. When it reports a
                    ' mismatch, only the first true case applies, in this order: quantity
                    ' mismatch, then no position, then missing security. For example, a plan with
                    ' no position whose quantity also mismatches is reported as a quantity
                    ' mismatch.
                    If PositionMatchesTP(oTP, bHasPosition, bQtyMatches, bMissingSecurity) = False Then
                        If Not bQtyMatches Then
                            CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan removed because its current " & _
                                "quantity does not match broker's position quantity (Position Quantity: {2}, " & _
                                "Trade Plan Quantity: {3}).", oTP.Symbol, oTP.Exchange, nTPQty, nActualQty), _
                                CLogUtils.enuLogFrequency.EveryTime)
                            sMsg = TL("Trade Plan for symbol '%1' does not match the quantity with broker's position.", _
                                oTP.Symbol) & vbNewLine
                            sMsg &= TL("Please re-apply a Trade Plan.")
                            oAlert = New frmAlert
                            oAlert.ShowAlert(TL("TradePlan Mismatch!"), sMsg, -1)
                            colDeletePlans.Add(oTP)
                        ElseIf Not bHasPosition Then
                            CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan removed because position " & _
                                "no longer exists.", oTP.Symbol, oTP.Exchange, nTPQty, nActualQty), _
                                CLogUtils.enuLogFrequency.EveryTime)
                            sMsg = TL("Trade Plan for symbol '%1' has been removed since position no longer " & _
                                "exists or could not be found.", oTP.Symbol)
                            oAlert = New frmAlert
                            oAlert.ShowAlert(TL("TradePlan Mismatch!"), sMsg, -1)
                            colDeletePlans.Add(oTP)
                        ElseIf bMissingSecurity Then
                            CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan removed because " & _
                                "symbol information could not be found.", oTP.Symbol, oTP.Exchange, nTPQty, nActualQty), _
                                CLogUtils.enuLogFrequency.EveryTime)
                            sMsg = TL("Trade Plan for symbol '%1' has been removed since symbol information " & _
                                "could not be found.", oTP.Symbol)
                            oAlert = New frmAlert
                            oAlert.ShowAlert(TL("TradePlan Mismatch!"), sMsg, -1)
                            colDeletePlans.Add(oTP)
                        End If
                    End If
                End If
            End If
        Next

        'Trade Plan no longer applies and needs to be removed.
        For Each oTP In colDeletePlans
            ' Deletion runs after the loop so the cache is not changed while it is enumerated.
            ' Each plan is deleted under the client's name, removed from the cache by its symbol
            ' key, and its chart is refreshed.
            DeleteTradePlan(oTP, moClient.Name)
            moActiveCache.Remove(oTP.Symbol, oTP.Country, oTP.Exchange, oTP.SymbolType)
            moOTUtility.RefreshChart(oTP.Symbol, oTP.Country, oTP.Exchange, oTP.SymbolType)
        Next

    End Sub

    ''' <summary>
    ''' Clears the content of the VBA folder.
    ''' </summary>
    ''' <remarks>The VBA code is searched for obsolete functions. If the obsolete function is
    ''' found, the file is deleted.</remarks>
    Private Sub IfcClearVBAFolder() Implements ITradePlanManager.ClearVBAFolder

        ' All the work is done by CVBAUtils.CleanVBADirectory; this method uses no manager state.
        CVBAUtils.CleanVBADirectory()

    End Sub

#End Region

End Class
