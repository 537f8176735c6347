' Stores trade plans and templates in DAO databases and keeps a live-trade server in step with
' this client's trades. Plan rows in the brokerage database are keyed by brokerage, account,
' symbol, country, exchange, symbol type and bar setting, and UpdateTradePlan upserts them with a
' reentrancy guard whose skipped writes EnsurePlansAreUpdated picks up later. Each template is a
' separate database file holding one binary row, cached after every save. Server trade IDs live in
' mcolSWLiveTrades under TradeKey strings: InitTrades rebuilds that map from the server,
' AddTradeID, GetTradeID and DeleteTradeID maintain it, and the transmit and recall methods read
' it. UpdateTradePlanFromOrder folds broker order events into the matching plan order, saves the
' plan, then either processes or completes it.
Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTBase70.modLocalize
Imports VTBrokerageUtility70
Imports VTUtility70
Imports dao
Imports System.IO

Partial Public Class CTradePlanManager
    Implements ITradePlanManager
    Implements IOrderEventsNotify
    Implements IPositionEventsNotify
    Implements IOTDataNotifyTicks
    Implements INSAnalyzeNotify

    ''' <summary>
    ''' Writes every cached plan whose UpdateInDB flag is set, using the client name as the
    ''' brokerage. UpdateTradePlan sets that flag when a call arrives while another write is running
    ''' and clears it after a successful write, so this pass catches up on writes that were skipped.
    ''' With no active cache it does nothing.
    ''' </summary>
    Private Sub EnsurePlansAreUpdated()
        Dim oTradePlan As ITradePlan

        If moActiveCache IsNot Nothing Then
            For Each oTradePlan In moActiveCache.CachedPlans
                If oTradePlan.UpdateInDB Then
                    UpdateTradePlan(moClient.Name, oTradePlan)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Removes the stored rows for a plan, matched on the same columns as the lookup in
    ''' UpdateTradePlan. Text values are escaped with SQLFixup and numeric enum values are joined in
    ''' directly, while the account name is bound as a DAO parameter.
    ''' </summary>
    Private Sub DeleteTradePlan(ByVal oTradePlan As ITradePlan, ByVal sBroker As String)
        Dim sSQL As String
        Dim oQuery As dao.QueryDef

        ' Like the lookup in UpdateTradePlan, this match has an AccountName term, so it removes
        ' only this account's plan rows for the symbol and bar setting.
        sSQL = "PARAMETERS [pAccountName] Text ( 255 ); " & _
                "Delete From [TradePlans] Where [Brokerage] = '" & modDBUtils.SQLFixup(sBroker) & "' AND " & _
                "      [Symbol] = '" & modDBUtils.SQLFixup(oTradePlan.Symbol) & "' AND " & _
                "      [Country] = '" & modDBUtils.SQLFixup(oTradePlan.Country) & "' AND " & _
                "      [Exchange] = '" & modDBUtils.SQLFixup(oTradePlan.Exchange) & "' AND " & _
                "      [SymbolType] = " & oTradePlan.SymbolType & " AND " & _
                "      [Periodicity] = " & oTradePlan.Periodicity & " AND " & _
                "      [Compression] = " & oTradePlan.Compression & " AND " & _
                "      [AccountName] = [pAccountName]"

        ' A QueryDef created with an empty name is temporary and is not saved in the database, so
        ' each delete builds and discards its own.
        oQuery = moBrokerageDB.CreateQueryDef("", sSQL)
        oQuery.Parameters("pAccountName").Value = oTradePlan.AccountName
        oQuery.Execute()
        oQuery.Close()

    End Sub

    ''' <summary>
    ''' Inserts or updates the plan's row, rewrites its binary data and Active flag, then refreshes
    ''' any plan view and chart that show the symbol. The Static flag is kept per manager instance
    ''' and stops nested writes.
    ''' </summary>
    Private Sub UpdateTradePlan(ByVal sBroker As String, ByVal oTradePlan As ITradePlan)
        Static mbUpdating As Boolean
        Dim sSQL As String
        Dim rsTP As Recordset

        'If we are already updating the trade plan, don't try again...
        If mbUpdating Then
            ' A nested call only marks the plan as dirty. EnsurePlansAreUpdated writes it later,
            ' so the plan is not lost and the outer write is not disturbed.
            oTradePlan.UpdateInDB = True
            Exit Sub
        End If

        ' The flag is set before any database work, and the Finally block resets it even if DAO
        ' throws. Without that reset, every later call would only set UpdateInDB and never write.
        mbUpdating = True
        Try
            sSQL = "Select * From [TradePlans] Where [Brokerage] = '" & modDBUtils.SQLFixup(sBroker) & "' AND " &
                    "      [Symbol] = '" & modDBUtils.SQLFixup(oTradePlan.Symbol) & "' AND " &
                    "      [Country] = '" & modDBUtils.SQLFixup(oTradePlan.Country) & "' AND " &
                    "      [Exchange] = '" & modDBUtils.SQLFixup(oTradePlan.Exchange) & "' AND " &
                    "      [SymbolType] = " & oTradePlan.SymbolType & " AND " &
                    "      [Periodicity] = " & oTradePlan.Periodicity & " AND " &
                    "      [Compression] = " & oTradePlan.Compression & " AND " &
                    "      [AccountName] = '" & modDBUtils.SQLFixup(oTradePlan.AccountName) & "'"
            rsTP = moBrokerageDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

            ' No matching row means a new plan, so the key columns and TPExchange are written only
            ' here; an existing row already holds matching keys.
            If rsTP.EOF Then
                rsTP.AddNew()
                rsTP.Fields("Brokerage").Value = sBroker
                rsTP.Fields("AccountName").Value = oTradePlan.AccountName
                rsTP.Fields("Symbol").Value = oTradePlan.Symbol
                rsTP.Fields("Country").Value = oTradePlan.Country
                rsTP.Fields("Exchange").Value = oTradePlan.Exchange
                rsTP.Fields("SymbolType").Value = oTradePlan.SymbolType
                rsTP.Fields("Periodicity").Value = oTradePlan.Periodicity
                rsTP.Fields("Compression").Value = oTradePlan.Compression
                rsTP.Fields("TPExchange").Value = oTradePlan.TPExchange
            Else
                rsTP.Edit()
                ' The old blob is cleared so TradePlanToBinary writes into an empty field; a new
                ' row has no data to clear.
                rsTP.Fields("TradePlanData").Value = Nothing
            End If

            ' Active is True only for a plan that has started and not completed. For example,
            ' Started True with Completed False stores True, and Started True with Completed True
            ' stores False.
            rsTP.Fields("Active").Value = oTradePlan.Started AndAlso Not oTradePlan.Completed

            TradePlanToBinary(oTradePlan, rsTP.Fields("TradePlanData"))

            rsTP.Update()
            rsTP.Close()

            ' The dirty flag is cleared only after Update and Close have succeeded, so a failed
            ' write leaves the plan marked for EnsurePlansAreUpdated.
            oTradePlan.UpdateInDB = False

            ' The setup view is refreshed only when it is showing this plan's symbol, country,
            ' exchange and type.
            If moTradePlanSetup IsNot Nothing AndAlso moTradePlanSetup.SymbolMatch(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType) Then
                moTradePlanSetup.RefreshPlanView()
            End If

            moOTUtility.RefreshChart(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
        Finally
            mbUpdating = False
        End Try

    End Sub

    ''' <summary>
    ''' Sends a snapshot of one symbol's trade to the live-trade server. bAdd True registers a new
    ''' trade. bAdd False updates the trade already recorded in mcolSWLiveTrades and stops at once
    ''' when GetTradeID returns -1. Options and future spreads are never sent, and nothing is sent
    ''' while the server is missing or disconnected.
    ''' </summary>
    Private Sub TransmitTradeUpdate(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal oPosition As IPosition,
                                    ByVal oOrder As IOrder, ByVal bAdd As Boolean)
        Dim dPrice As Double
        Dim lTradeID As Long
        Dim nCompression As Int16
        Dim nPeriodicity As enuPeriodicity
        Dim oAccount As IAccount
        Dim oDP As CNSDPBase = Nothing
        Dim oPositionMgr As IPositionManager = Nothing
        Dim oPlan As ITradePlan = Nothing

        If moSWLiveTradeServer IsNot Nothing Then
            If moSWLiveTradeServer.Connected Then
                If nSymbolType <> enuSymbolType.enuSymbolTypeOption Then
                    If nSymbolType <> enuSymbolType.enuSymbolTypeFutureSpread Then

                        If Not bAdd Then
                            lTradeID = GetTradeID(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                            If lTradeID <= 0 Then Exit Sub
                        End If

                        ' oAccount stays Nothing when the account is unknown, and then the rest of
                        ' the method is skipped.
                        If moClient.AccountCollection.ContainsAccount(sAccountName) Then oAccount = moClient.AccountCollection.Account(sAccountName)

                        If oAccount IsNot Nothing Then

                            If moOTUtility.GetSendTradesToElite(moClient.Broker, oAccount.AccountName) Then
                                ' The bar setting comes from the symbol's active plan, or falls
                                ' back to daily bars with compression 1 when there is no plan.
                                ' GetDP then loads data for that setting.
                                If moActiveCache.Contains(sSymbol, sCountry, sExchange, nSymbolType) Then
                                    oPlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)

                                    nPeriodicity = oPlan.Periodicity
                                    nCompression = oPlan.Compression
                                Else
                                    nPeriodicity = enuPeriodicity.enuPeriodDaily
                                    nCompression = 1
                                End If

                                oDP = moDataManager.GetDP(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

                                If oDP Is Nothing Then Exit Sub

                                ' If the caller passed no position, the open position for this
                                ' account and symbol is looked up so it can supply a price and be
                                ' sent with the args.
                                If oPosition Is Nothing Then
                                    oPositionMgr = moClient.OpenPositionCollection.Position(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                                    If oPositionMgr IsNot Nothing Then oPosition = oPositionMgr.Position(sSymbol, nSymbolType)
                                End If

                                ' The price is the last bar's close when bars exist. Otherwise it
                                ' is the position's exit price if that is above zero, or else its
                                ' last price. With neither bars nor a position, dPrice stays 0.
                                If oDP.NumRec > 0 Then
                                    dPrice = oDP.Close(oDP.NumRec - 1)
                                ElseIf oPosition IsNot Nothing Then
                                    If oPosition.ExitPrice > 0 Then
                                        dPrice = oPosition.ExitPrice
                                    Else
                                        dPrice = oPosition.LastPrice
                                    End If
                                End If

                                ' A trade is sent only when there is an active plan, a position,
                                ' or both.
                                If oPlan Is Nothing And oPosition Is Nothing Then Exit Sub

                                Dim colOrders As List(Of IOrder) = moClient.OpenOrderCollection.OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

                                Dim oArgs As CSWLiveTradeServerAPI.CTransmitArgs

                                Dim nTradePlanState As ITradePlan.TypeTradePlanState = TradePlanState(oDP, 0)

                                ' The connection is tested again here, so the send is skipped if
                                ' the server has dropped since the first test.
                                If moSWLiveTradeServer IsNot Nothing Then
                                    If moSWLiveTradeServer.Connected Then
                                        oArgs = New CSWLiveTradeServerAPI.CTransmitArgs

                                        oArgs.Broker = moClient.Name
                                        oArgs.AccountName = oAccount.AccountName
                                        oArgs.AccountEquity = oAccount.CurrentEquity
                                        oArgs.Add = bAdd
                                        oArgs.AllOrders = colOrders
                                        oArgs.Symbol = sSymbol
                                        oArgs.Country = sCountry
                                        oArgs.Exchange = sExchange
                                        oArgs.SymbolType = nSymbolType
                                        oArgs.Periodicity = nPeriodicity
                                        oArgs.Compression = nCompression
                                        oArgs.TradePlanState = nTradePlanState
                                        oArgs.TickSize = oDP.TickSize
                                        oArgs.LastPrice = dPrice
                                        oArgs.EventOrder = oOrder
                                        oArgs.Position = oPosition

                                        ' New trades go out with TradeID -1, and updates carry the
                                        ' recorded ID.
                                        If oArgs.Add Then
                                            oArgs.TradeID = -1
                                        Else
                                            oArgs.TradeID = lTradeID
                                        End If

                                        ' Only a successful add records an ID. The value stored is
                                        ' whatever oArgs.TradeID holds after TransmitTrade
                                        ' returns, and a failed transmit leaves the map unchanged.
                                        If moSWLiveTradeServer.TransmitTrade(oArgs) Then
                                            If bAdd Then
                                                AddTradeID(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, oArgs.TradeID)

                                            End If
                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Withdraws a symbol's trade from the live-trade server once nothing is left to share, then
    ''' drops the local ID mapping. Options and future spreads are ignored.
    ''' </summary>
    Private Sub TransmitTradeRecall(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType)
        Dim lTradeID As Long

        If nSymbolType <> enuSymbolType.enuSymbolTypeOption Then
            If nSymbolType <> enuSymbolType.enuSymbolTypeFutureSpread Then
                If moSWLiveTradeServer IsNot Nothing Then
                    If moSWLiveTradeServer.Connected Then
                        ' When CanRecallTrade refuses, the method exits before DeleteTradeID, so
                        ' the mapping survives for later updates.
                        If Not CanRecallTrade(sAccountName, sSymbol, sCountry, sExchange, nSymbolType) Then
                            Exit Sub
                        End If

                        lTradeID = GetTradeID(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                        If lTradeID > 0 Then
                            moSWLiveTradeServer.RecallTradePlan(lTradeID)
                        End If

                    End If
                End If

                ' The mapping is removed even when the server is missing or disconnected, or when
                ' no ID above zero was found.
                DeleteTradeID(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds mcolSWLiveTrades from the trades the server reports, keeping only rows whose broker
    ''' matches this client's name, compared without regard to case. A trade is kept if its symbol
    ''' has an active plan or the account holds a position; every other one is recalled.
    ''' </summary>
    Private Sub InitTrades()
        Dim alTradeIDs As List(Of Long) = New List(Of Long)
        Dim lTradeIDs() As Long
        Dim lFinalTradeID As Long
        Dim nSymbolTypes() As enuSymbolType
        Dim sBrokers() As String
        Dim sAccountNames() As String
        Dim sSymbols() As String
        Dim sCountries() As String
        Dim sExchanges() As String
        Dim bInPlan As Boolean
        Dim bHasPosition As Boolean
        Dim lIndex As Integer
        Dim sTradeKey As String
        Dim nRet As Int32
        Dim oInstBase As INSSymbol

        mcolSWLiveTrades.Clear()

        If moSWLiveTradeServer IsNot Nothing Then
            If moSWLiveTradeServer.Connected Then
                ' GetTrades fills parallel arrays and returns their count, so index i of each
                ' array describes one trade. A count of 0 skips the loop.
                nRet = moSWLiveTradeServer.GetTrades(lTradeIDs, sBrokers, sAccountNames, sSymbols, sCountries, sExchanges, nSymbolTypes)

                For lIndex = 0 To nRet - 1
                    If StrComp(moClient.Name, sBrokers(lIndex), CompareMethod.Text) = 0 Then
                        ' The symbol is resolved from the server's symbol and country only. The
                        ' exchange and type used for the key come from oInstBase, not from the
                        ' server's arrays.
                        moOTUtility.GetSymbolInfo(sSymbols(lIndex), sCountries(lIndex), oInstBase)

                        If oInstBase IsNot Nothing Then
                            With oInstBase
                                bInPlan = moActiveCache.Contains(.Symbol, .Country, .Exchange, .SymbolType)

                                bHasPosition = moClient.OpenPositionCollection.ContainsPosition(sAccountNames(lIndex), .Symbol, .Country, .Exchange, .SymbolType)

                                If bInPlan OrElse bHasPosition Then
                                    sTradeKey = TradeKey(sAccountNames(lIndex), .Symbol, .Country, .Exchange, .SymbolType)
                                    mcolSWLiveTrades.Add(sTradeKey, lTradeIDs(lIndex))
                                Else
                                    'Cancel this trade...
                                    alTradeIDs.Add(lTradeIDs(lIndex))
                                End If

                            End With
                        End If

                    End If

                    ' Reset on each row so a later GetSymbolInfo call that leaves its ByRef
                    ' argument unset cannot reuse the previous row's symbol.
                    oInstBase = Nothing
                Next

            End If

        End If


        ' Recalls run after the scan finishes. When the server was absent or disconnected, the
        ' list is empty and nothing runs.
        For Each lFinalTradeID In alTradeIDs
            moSWLiveTradeServer.RecallTradePlan(lFinalTradeID)
        Next

    End Sub

    ''' <summary>
    ''' Records the server ID under the same key format that GetTradeID and DeleteTradeID read.
    ''' </summary>
    Private Sub AddTradeID(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal lTradeID As Long)
        Dim sTradeKey As String

        sTradeKey = TradeKey(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        mcolSWLiveTrades.Add(sTradeKey, lTradeID)

    End Sub

    ''' <summary>
    ''' Returns the recorded server ID, or -1 when the symbol has none. Callers treat any value of 0
    ''' or less as no shared trade.
    ''' </summary>
    Private Function GetTradeID(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As Long
        Dim sTradeKey As String

        sTradeKey = TradeKey(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

        If mcolSWLiveTrades.ContainsKey(sTradeKey) Then
            Return mcolSWLiveTrades(sTradeKey)
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Forgets a symbol's server ID and asks the server to drop its cached data for that ID.
    ''' Nothing happens when no ID is recorded.
    ''' </summary>
    Private Sub DeleteTradeID(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType)
        Dim sTradeKey As String
        Dim lTradeID As Long

        sTradeKey = TradeKey(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

        If mcolSWLiveTrades.ContainsKey(sTradeKey) Then
            lTradeID = mcolSWLiveTrades(sTradeKey)
            mcolSWLiveTrades.Remove(sTradeKey)

            If moSWLiveTradeServer IsNot Nothing Then
                moSWLiveTradeServer.CleanTradeCache(lTradeID)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A trade may be recalled only when sending is enabled for the account, the symbol has no
    ''' active plan, and any open position has no active or pending entries. For example, a position
    ''' with NumActive 0 and NumPending 1 blocks the recall.
    ''' </summary>
    Private Function CanRecallTrade(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As Boolean
        Dim oPosition As IPositionManager

        If Not moOTUtility.GetSendTradesToElite(moClient.Broker, sAccountName) Then
            Return False
        End If

        If moActiveCache.Contains(sSymbol, sCountry, sExchange, nSymbolType) Then
            Return False
        End If

        If moClient.OpenPositionCollection.ContainsPosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType) Then
            oPosition = moClient.OpenPositionCollection.Position(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

            If (oPosition.NumActive > 0) OrElse (oPosition.NumPending > 0) Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Example: account "A1", symbol "IBM", country "US", exchange "NYSE" and enuSymbolType.enuSymbolTypeStock
    ''' give "A1;IBM;US;NYSE;Stock", since the enum's ToString yields its member name.
    ''' </summary>
    Private Function TradeKey(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As String

        ' The key has no broker part, and InitTrades loads only this client's broker, so keys stay
        ' unique within one manager.
        Return sAccountName & ";" & sSymbol & ";" & sCountry & ";" & sExchange & ";" & nSymbolType.ToString

    End Function

    ''' <summary>
    ''' Creates a new template database file named after the template, with a one-column binary
    ''' table, a Version table with one row, and a single data row. It then puts the template in the
    ''' cache. UpdateTemplate is the path for rewriting an existing file.
    ''' </summary>
    Friend Sub SaveNewTemplate(ByVal oTemplate As ITradePlanTemplate)
        Dim dbToWrite As Database
        Dim rsTemp As Recordset
        Dim sSQL As String

        dbToWrite = goDBEngine().CreateDatabase(CTradePlanUtils.TemplatePath & oTemplate.TemplateName & CTradePlanUtils.TemplateExtension, ";LANGID=0x0409;CP=1252;COUNTRY=0")

        sSQL = "CREATE TABLE [" & CTradePlanUtils.TemplateTableName & "] ([TradePlanData] IMAGE)"
        dbToWrite.Execute(sSQL)

        sSQL = "CREATE TABLE [Version] ([Number] TEXT(32) NOT NULL)"
        dbToWrite.Execute(sSQL)

        sSQL = "INSERT INTO [Version] ([Number]) VALUES('2010 PR3L')"
        dbToWrite.Execute(sSQL)

        sSQL = "Select * From [" & CTradePlanUtils.TemplateTableName & "]"
        rsTemp = dbToWrite.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)
        rsTemp.AddNew()

        ' The field is filled while the recordset is in AddNew mode, and the row is committed by
        ' the following Update.
        TemplateToBinary(oTemplate, rsTemp.Fields("TradePlanData"))

        rsTemp.Update()
        rsTemp.Close()

        dbToWrite.Close()

        ' The cache is updated only after the file has been written and closed.
        UpdateTemplateInCache(oTemplate.TemplateName, oTemplate)

    End Sub

    ''' <summary>
    ''' Opens an existing template file and rewrites its first row, or adds one when the table is
    ''' empty. Any rows after the first are left as they are. It then refreshes the cache entry.
    ''' </summary>
    Friend Sub UpdateTemplate(ByVal oTemplate As ITradePlanTemplate)
        Dim sSQL As String
        Dim dbToWrite As Database
        Dim rsTemp As Recordset

        dbToWrite = goDBEngine().OpenDatabase(CTradePlanUtils.TemplatePath & oTemplate.TemplateName & CTradePlanUtils.TemplateExtension)

        sSQL = "Select * From [" & CTradePlanUtils.TemplateTableName & "]"
        rsTemp = dbToWrite.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

        If Not rsTemp.EOF Then
            rsTemp.Edit()
            TemplateToBinary(oTemplate, rsTemp.Fields("TradePlanData"))
            rsTemp.Update()
        Else
            rsTemp.AddNew()
            TemplateToBinary(oTemplate, rsTemp.Fields("TradePlanData"))
            rsTemp.Update()
        End If

        rsTemp.Close()

        dbToWrite.Close()

        UpdateTemplateInCache(oTemplate.TemplateName, oTemplate)

    End Sub

    ''' <summary>
    ''' Serializes the template into a MemoryStream through a BinaryWriter and passes the stream to
    ''' CDBUtils.AppendBinaryData for the field. Closing the writer also closes the stream, so the
    ''' close must come after the data has been handed over.
    ''' </summary>
    Private Sub TemplateToBinary(ByVal oTemplate As ITradePlanTemplate, ByVal oField As Field)
        Dim GR As MemoryStream = New MemoryStream
        Dim BR As BinaryWriter = New BinaryWriter(GR)

        oTemplate.ToBinary(BR)
        CDBUtils.AppendBinaryData(GR, oField)

        BR.Close()

    End Sub

    ''' <summary>
    ''' Same stream handling as TemplateToBinary, used by UpdateTradePlan for plan rows.
    ''' </summary>
    Private Sub TradePlanToBinary(ByVal oTradePlan As ITradePlan, ByVal oField As Field)
        Dim GR As MemoryStream = New MemoryStream
        Dim BR As BinaryWriter = New BinaryWriter(GR)

        oTradePlan.ToBinary(BR)
        CDBUtils.AppendBinaryData(GR, oField)

        BR.Close()

    End Sub

    ''' <summary>
    ''' Loads every template file in the template folder and keeps the ones whose target the user is
    ''' licensed for. Options templates need AuthorizedOptionsModule, spread templates need
    ''' AuthorizedPairTrader, stock and futures templates are always kept, and any other target or
    ''' failed load is dropped.
    ''' </summary>
    Private Function LoadTemplates() As List(Of ITradePlanTemplate)
        Dim sName As String
        Dim colTemplateNames As List(Of String) = New List(Of String)
        Dim colTemplates As List(Of ITradePlanTemplate) = New List(Of ITradePlanTemplate)
        Dim oTemplate As ITradePlanTemplate

        ' Dir with a pattern starts a shared enumeration that each argument-less Dir() call
        ' continues. All names are therefore collected before any file is opened.
        sName = Dir(CTradePlanUtils.TemplatePath & "*" & CTradePlanUtils.TemplateExtension, FileAttribute.Normal)

        While Len(sName) > 0
            ' Dir returns bare file names, and stripping the extension gives the template name
            ' that LoadTemplate adds the path and extension back to.
            colTemplateNames.Add(IO.Path.GetFileNameWithoutExtension(sName))
            sName = Dir()
        End While

        For Each sName In colTemplateNames

            oTemplate = LoadTemplate(sName)

            If oTemplate IsNot Nothing Then
                If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions Then
                    If Not goSecurity.AuthorizedOptionsModule Then
                        Continue For
                    End If
                ElseIf oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuSpreads Then
                    If Not goSecurity.AuthorizedPairTrader Then
                        Continue For
                    End If
                ElseIf oTemplate.Target <> ITradePlanTemplate.enuTemplateTarget.enuStocksFutures Then
                    'Unknown target, skip it...
                    Continue For
                End If

                colTemplates.Add(oTemplate)
            End If

        Next

        Return colTemplates

    End Function

    ''' <summary>
    ''' Returns Nothing when the file is missing or its table has no readable binary row. The file's
    ''' schema is upgraded before the data is read.
    ''' </summary>
    Private Function LoadTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
        Dim dbIn As Database
        Dim fiTemplate As FileInfo
        Dim BR As BinaryReader = Nothing
        Dim rsTemp As Recordset
        Dim oTemplate As ITradePlanTemplate = Nothing
        Dim sSQL As String

        fiTemplate = New FileInfo(CTradePlanUtils.TemplatePath & sTemplateName & CTradePlanUtils.TemplateExtension)

        If Not fiTemplate.Exists Then Return Nothing

        dbIn = goDBEngine().OpenDatabase(CTradePlanUtils.TemplatePath & sTemplateName & CTradePlanUtils.TemplateExtension)

        modDBUpdates.UpgradeTemplateDB(dbIn, moOTUtility, sTemplateName)

        sSQL = "Select [TradePlanData] From [" & CTradePlanUtils.TemplateTableName & "]"

        rsTemp = dbIn.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

        EnsureTemplate(rsTemp, sTemplateName)

        If Not rsTemp.EOF Then
            BR = CDBUtils.ReadBinaryData(rsTemp.Fields("TradePlanData"))
        End If

        If BR IsNot Nothing Then
            oTemplate = New CTradePlanTemplate
            ' The template is read without any symbol, so FromBinary gets empty symbol fields, a
            ' stock type and enuPeriodInvalid.
            oTemplate.FromBinary("", "", "", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodInvalid, 0, "", mcolAllStops, moOTUtility, BR)
            BR.Close()
            ' The file name overrides the names inside the stored data, so the long plan, short
            ' plan and template all carry the name the file is saved under.
            oTemplate.LongPlan.TradePlanBase = sTemplateName
            oTemplate.ShortPlan.TradePlanBase = sTemplateName
            oTemplate.TemplateName = sTemplateName
        End If

        rsTemp.Close()
        dbIn.Close()

        Return oTemplate

    End Function

    ''' <summary>
    ''' Applies one broker order event to the plan order it belongs to. The order is matched by
    ''' token, then by order number. Its state is updated, the plan is saved, and then the plan
    ''' either moves forward on a fill or completes when a cancel or reject leaves no working
    ''' position. Plans are found by the order's underlyer, so an option order updates its
    ''' underlying symbol's plan.
    ''' </summary>
    Private Sub UpdateTradePlanFromOrder(ByVal oOrder As IOrder)
        Dim oPlan As ITradePlan
        Dim bSymbolInPlan As Boolean
        Dim dSubmittedPrice As Double
        Dim bAutoRemoveFromDB As Boolean
        Dim frmAlertObj As VTBrokerageUI70.frmAlert
        Dim intLastBarNum As Integer
        Dim dteLastBarDate As Date
        Dim dLastClose As Double
        Dim DP As CNSDPBase
        Dim oIni As CIni
        Dim oExistingCondition As ITradeCondition
        Dim oExistingStep As ITradeStep
        Dim oExistingOrder As ITradePlanOrder
        Dim oPosition As IPositionManager
        Dim sSymbolAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType

        If mbDisposing Then Exit Sub

        CLogUtils.LogIt(String.Format("{0}, {1}: TradePlanManager update from order event (Country: {2}, SymbolType {3}, Order Event: {4}, Order Type: {5}, Order Action: {6}, Order TIF: {7}, Quantity: {8}).",
            oOrder.Symbol, oOrder.Exchange, oOrder.Country, oOrder.SymbolType, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), COrderUtils.OrderActionToString(oOrder.OrderAction), COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Quantity), CLogUtils.enuLogFrequency.EveryTime)

        ' Execution reporting to moOTWeb happens only for live accounts, and for every executed
        ' order, whether or not it belongs to a plan.
        If Not moClient.PaperBased And oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted Then
            moOTWeb.SetOrderExecution(Now, moOTUtility.CustNum, moClient.Broker, oOrder.AccountName)
        End If

        sSymbolAccountName = oOrder.AccountName
        sSymbol = oOrder.UnderlyerSymbol
        sCountry = oOrder.UnderlyerCountry
        sExchange = oOrder.UnderlyerExchange
        nSymbolType = oOrder.UnderlyerSymbolType

        ' bAdd is False, so the server is told only when this symbol already has a recorded trade
        ' ID.
        TransmitTradeUpdate(sSymbolAccountName, sSymbol, sCountry, sExchange,
                            nSymbolType, Nothing, oOrder, False)

        oPlan = GetActiveTradePlan(sSymbol, sCountry, sExchange, nSymbolType, bSymbolInPlan, bSymbolInPlan, intLastBarNum, intLastBarNum)

        If oPlan IsNot Nothing Then
            ' The token lookup comes first and the order number is the fallback. An order matching
            ' neither is not a plan order and is ignored.
            If Not FindOrder(oPlan, oOrder.Token, True, oExistingStep, oExistingCondition, oExistingOrder) Then
                If Not FindOrder(oPlan, oOrder.OrderNumber, False, oExistingStep, oExistingCondition, oExistingOrder) Then
                    Exit Sub
                End If
            End If

            DP = moDataManager.GetDP(oPlan.Symbol, oPlan.Country, oPlan.Exchange, oPlan.SymbolType, oPlan.Periodicity, oPlan.Compression)

            ' Without a data series the event is dropped silently, and with an empty series the
            ' method exits, because the last-bar date and close are needed below.
            If DP IsNot Nothing Then
                If DP.NumRec <= 0 Then Exit Sub

                moDataManager.GetLastBarInfo(DP, intLastBarNum, dteLastBarDate, dLastClose)

                ' An order already marked filled ignores later events, so a late status update
                ' cannot undo the fill.
                If Not oExistingOrder.OrderFilled Then

                    oExistingOrder.OrderEvent = oOrder.OrderEvent

                    oExistingOrder.OrderNumber = oOrder.OrderNumber

                    oExistingOrder.Quantity = oOrder.Quantity

                    ' These events mean the order is working or filled. Executed records the fill,
                    ' and every other event in this group records the submitted date and price
                    ' instead.
                    If oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted Or oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderEnter Or oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderAcknowleged Or oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderLive Or oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderCancelRejected Or oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderReplaceRejected Or oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderPriceUpdate Then
                        If oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted And Not oExistingOrder.OrderFilled Then
                            ' Paper accounts take the fill date from the bar the order executed
                            ' on, and live accounts use the broker's execution time.
                            If moClient.PaperBased Then
                                oExistingOrder.DateExecuted = oOrder.BarExecutedDate
                            Else
                                oExistingOrder.DateExecuted = oOrder.ExecutionDate
                            End If

                            oExistingOrder.ExecutedPrice = oOrder.ExecutionPrice

                            oExistingOrder.OrderFilled = True

                            dSubmittedPrice = oExistingOrder.ExecutedPrice
                        Else
                            oExistingOrder.DateSubmitted = oOrder.BarSubmittedDate
                            UpdateSubmittedPrice(oExistingOrder, oOrder)

                            dSubmittedPrice = oExistingOrder.SubmittedPrice

                            oExistingOrder.OrderSubmitted = True
                        End If

                        ' Any working or filled event ends an adjustment in progress and clears
                        ' its offset.
                        oExistingOrder.AdjustedOffset = 0
                        oExistingOrder.Adjusting = False

                        If oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderReplaceRejected Then
                            oExistingOrder.DateSubmitted = oOrder.BarSubmittedDate
                        End If
                    ElseIf oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderRejected Then
                        ' A rejected order is reset only after the plan has moved past step 0. A
                        ' reject at step 0 leaves the order as it was.
                        If oPlan.CurrentStep > 0 Then
                            ResetOrder(oExistingOrder)
                        End If
                    ElseIf oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderCanceled Then
                        ' A cancel during an adjustment marks the order unsubmitted with the
                        ' 1/1/1970 date. A cancel with Adjusting False leaves the submitted state
                        ' unchanged.
                        If oExistingOrder.Adjusting Then
                            oExistingOrder.OrderSubmitted = False
                            oExistingOrder.DateSubmitted = #1/1/1970#
                        End If
                    End If

                    CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan updated via order event (Trade Plan: {2}, Step: {3}, Order Event: {4}, Order Type: {5}, Order Action: {6}, Order TIF: {7}, Quantity: {8}, Order Level: {9}).",
                                        sSymbol, sExchange, oPlan.TradePlanBase, oPlan.CurrentStep, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), COrderUtils.OrderActionToString(oOrder.OrderAction), COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Quantity, dSubmittedPrice), CLogUtils.enuLogFrequency.EveryTime)

                    ' The plan is saved before ProcessPlan or CompleteTradePlan runs, so the
                    ' stored row reflects this event even if those calls change the plan again.
                    UpdateTradePlan(moClient.Name, oPlan)

                    If oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted Then
                        ' The option contract of a filled leg is recorded on the plan before
                        ' ProcessPlan evaluates the next step.
                        If oExistingOrder.OptionContract IsNot Nothing Then
                            oPlan.SetOptionContractForLeg(oExistingOrder.OptionContract,
                                                                oExistingOrder.LegID)
                        End If

                        ProcessPlan(oPlan, DP, dLastClose)
                    ElseIf oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderCanceled Or oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderRejected Then
                        ' A cancel or reject completes the plan when the account has no position
                        ' in the symbol, or has one with no active and no pending entries.
                        ' Otherwise the plan stays open for the remaining position.
                        If Not moClient.OpenPositionCollection.ContainsPosition(sSymbolAccountName, sSymbol, sCountry, sExchange, nSymbolType) Then
                            CompleteTradePlan(oPlan, Nothing, dteLastBarDate, True)
                        Else
                            oPosition = moClient.OpenPositionCollection.Position(sSymbolAccountName, sSymbol, sCountry, sExchange, nSymbolType)

                            If oPosition.NumActive <= 0 AndAlso oPosition.NumPending <= 0 Then
                                CompleteTradePlan(oPlan, Nothing, dteLastBarDate, True)
                            End If
                        End If

                        If oExistingOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderRejected Then
                            oExistingOrder.OrderError = True

                            ' Only paper accounts can suppress the alert, through the
                            ' ignore-warnings setting read from the brokerage database. Live
                            ' accounts alert whenever the reject carries a message.
                            If moClient.PaperBased Then
                                oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

                                'This is read for each reject...
                                bAutoRemoveFromDB = oIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, False)

                                oIni.Dispose()
                            End If

                            If oOrder.Message IsNot Nothing And Not bAutoRemoveFromDB Then

                                frmAlertObj = New VTBrokerageUI70.frmAlert
                                frmAlertObj.ShowAlert(TL("Processing Order Failed!"), TL("Processing Trade Plan Order for '%1' failed with reason: '%2'.", sSymbol, LTrim(oOrder.Message)), 60)

                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

End Class
