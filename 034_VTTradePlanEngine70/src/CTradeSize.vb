' Estimates how many units to trade for one symbol from live account figures and the user's sizing
' parameters. The constructor captures a CEquityOrder that describes the symbol at the current
' price. UpdateAccount then fills equity, starting balance and allocated dollars from order
' support; until it runs, mdEquity is zero, so every percent-of-equity size comes out zero. The
' sizing parameters are read from and written to an INI section. GetEquityOrders turns the legs
' that a trade plan expects at its current step into equity orders, and CTradeStats.Margin turns
' those into exposure per unit. That exposure feeds LoadTradeSizeDetails, GetDefaultMethodQuantity
' and CalculateManualQuantity, and RoundQuantity optionally snaps each result to a round lot.
Option Strict On
Option Explicit On
Imports VTBase70
Imports VTReportingEngine70
Imports VTUtility70
Imports VTBrokerageUtility70

Friend Class CTradeSize

    ''' <summary>
    ''' A stored default method with this name is rewritten by LoadParameters into either
    ''' PercentOfEquity or FixedTradeSize; the comparison ignores case.
    ''' </summary>
    Friend Const MANUAL_METHOD As String = "Manual"

    ''' <summary>
    ''' Scaling by 0.01, rounding with CInt and dividing back gives the nearest multiple of 100. For
    ''' example, 249 gives CInt(2.49) = 2, which becomes 200, and 350 gives CInt(3.5) = 4, which
    ''' becomes 400, because CInt rounds halves to even.
    ''' </summary>
    Private Const ROUND_LOT_DIVISOR As Double = 1.0 / 100.0

    Private moEquityOrder As CEquityOrder
    Private moOrderSupport As IOrderSupport
    ''' <summary>
    ''' Set to 50 by UpdateAccount and exposed through StartAllocation.
    ''' </summary>
    Private mfStartAllocation As Single
    Private mdEquity As Double
    ''' <summary>
    ''' Dollars already allocated in the account, filled by UpdateAccount and passed to the
    ''' simulation as the amount invested.
    ''' </summary>
    Private mdAllocated As Double
    Private mdStartingBalance As Double
    Private mfAllocatedPercent As Single
    ''' <summary>
    ''' Seeded by UpdateAccount as 100 for stocks and 1 otherwise; it can then be overwritten
    ''' through CurrentTradeSize.
    ''' </summary>
    Private mfCurrentQuantity As Single
    Private msProfile As String

    ''' <summary>
    ''' Each field is persisted under an INI key of the same name; the percent-of-equity field's key
    ''' is spelled "dPercentOfEquity".
    ''' </summary>
    Friend Structure TypeTradeSizeParameters
        Public dManualSize As Double
        Public bManualPercent As Boolean
        Public bRound As Boolean
        Public sDefaultMethod As String
        Public nLeverage As Integer
        Public dFixedAmount As Double
        Public dFixedTradeSize As Double
        Public dPercentOfEQuity As Double
        Public sVTSelectedMethod As String
    End Structure

    ''' <summary>
    ''' One entry per equity simulation method; dEquity holds that method's stored current equity,
    ''' not the live account equity.
    ''' </summary>
    Friend Structure TypeTradeSizeDetails
        Public sName As String
        Public bEnabled As Boolean
        Public dEquity As Double
        Public dTradeSize As Double
    End Structure

    ''' <summary>
    ''' The advisor number is kept on moEquityOrder and later copied onto every leg order that
    ''' GetEquityOrders builds.
    ''' </summary>
    Friend Sub New(ByVal oSymbol As INSSymbol, ByVal dCurrentDate As Date, ByVal dCurrentPrice As Double, ByVal nAdvisor As Integer, ByVal oOrderSupport As IOrderSupport, ByVal sProfile As String)

        moEquityOrder = New CEquityOrder
        moEquityOrder.sSymbol = oSymbol.Symbol
        moEquityOrder.sCountry = oSymbol.Country
        moEquityOrder.sExchange = oSymbol.Exchange
        moEquityOrder.nSymbolType = oSymbol.SymbolType
        ' A symbol with zero or negative margin gets a margin of 1, so the leveraged FixedAmount
        ' and PercentOfEquity sizes divide by 1 rather than by a non-positive value.
        If oSymbol.Margin > 0 Then
            moEquityOrder.dMargin = oSymbol.Margin
        Else
            moEquityOrder.dMargin = 1.0F
        End If
        moEquityOrder.dPriceFactor = oSymbol.PriceFactor
        moEquityOrder.dDate = dCurrentDate
        moEquityOrder.fCurrentPrice = CSng(dCurrentPrice)
        moEquityOrder.nADV = nAdvisor
        moOrderSupport = oOrderSupport
        msProfile = sProfile

    End Sub

    ''' <summary>
    ''' Missing keys fall back to zero sizes, no rounding, leverage 1 and the PercentOfEquity
    ''' method.
    ''' </summary>
    Friend Function LoadParameters(ByVal oINI As CIni, ByVal sSection As String, ByVal oDP As CNSDPBase) As TypeTradeSizeParameters

        With LoadParameters
            .dManualSize = CDbl(oINI.LoadData(sSection, "dManualSize", CDec(0)))
            .bManualPercent = CBool(oINI.LoadData(sSection, "bManualPercent", CBool(False)))
            .bRound = CBool(oINI.LoadData(sSection, "bRound", CBool(False)))
            .nLeverage = CInt(oINI.LoadData(sSection, "nLeverage", CInt(1)))

            .dFixedAmount = CDbl(oINI.LoadData(sSection, "dFixedAmount", CDec(0)))
            .dFixedTradeSize = CDbl(oINI.LoadData(sSection, "dFixedTradeSize", CDec(0)))
            .dPercentOfEQuity = CDbl(oINI.LoadData(sSection, "dPercentOfEquity", CDec(0)))
            .sDefaultMethod = CStr(oINI.LoadData(sSection, "sDefaultMethod", "PercentOfEquity"))
            ' A "Manual" default is converted so callers only see named methods. With the percent
            ' flag set, a manual size of 5 becomes PercentOfEquity with 5; otherwise it becomes
            ' FixedTradeSize with the same number.
            If StrComp(.sDefaultMethod, MANUAL_METHOD, CompareMethod.Text) = 0 Then
                If .bManualPercent Then
                    .sDefaultMethod = "PercentOfEquity"
                    .dPercentOfEQuity = .dManualSize
                Else
                    .sDefaultMethod = "FixedTradeSize"
                    .dFixedTradeSize = .dManualSize
                End If
            End If
            ' The selected method defaults to the already converted default method, so a section
            ' without this key follows the default.
            .sVTSelectedMethod = CStr(oINI.LoadData(sSection, "sVTSelectedMethod", .sDefaultMethod))

        End With

    End Function

    ''' <summary>
    ''' Writes the structure as given, so a default method converted by LoadParameters is stored
    ''' under its new name.
    ''' </summary>
    Friend Sub SaveParameters(ByVal oINI As CIni, ByVal sSection As String, ByVal oDP As CNSDPBase, ByVal tTradeSizeParams As TypeTradeSizeParameters)

        oINI.SaveData(sSection, "dManualSize", tTradeSizeParams.dManualSize)
        oINI.SaveData(sSection, "bManualPercent", tTradeSizeParams.bManualPercent)
        oINI.SaveData(sSection, "bRound", tTradeSizeParams.bRound)
        oINI.SaveData(sSection, "sDefaultMethod", tTradeSizeParams.sDefaultMethod)
        oINI.SaveData(sSection, "nLeverage", tTradeSizeParams.nLeverage)
        oINI.SaveData(sSection, "dFixedAmount", tTradeSizeParams.dFixedAmount)
        oINI.SaveData(sSection, "dFixedTradeSize", tTradeSizeParams.dFixedTradeSize)
        oINI.SaveData(sSection, "dPercentOfEquity", tTradeSizeParams.dPercentOfEQuity)
        oINI.SaveData(sSection, "sVTSelectedMethod", tTradeSizeParams.sVTSelectedMethod)

    End Sub

    ''' <summary>
    ''' Fills atTradeSizeDetails with one entry per simulation method and returns the method count.
    ''' Indexing atEquityResults by the same loop counter assumes the stored results line up with
    ''' the methods in order.
    ''' </summary>
    Friend Function LoadTradeSizeDetails(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal oTradePlan As ITradePlan, ByVal tTradeSizeParams As TypeTradeSizeParameters, ByRef atTradeSizeDetails() As TypeTradeSizeDetails) As Integer

        ' The profile INI is needed only for the equity parameters and is disposed right after
        ' that read.
        Dim oIni As CIni = New CIni(CDBUtils.ProfileDBPath(msProfile), "INI")
        Dim oEquity As CEquity = New CEquity

        ' Read data needed for calculations
        '       Estimated position size
        Dim tEquityParams As CEquityParameters = oEquity.LoadEquityParameters(oIni, "EquityParameters", Nothing)
        oIni.Dispose()

        '       Simulated trade size
        Dim atEquityResults() As CEquityRunDetails = Nothing
        ' atEquityResults stays Nothing when no stored results exist; the loop below then disables
        ' every method.
        oEquity.LoadEquityResults(msProfile, oEquity.SimulationMethods, atEquityResults, Nothing)

        ' Get the estimate equity orders for this position.
        Dim aoEquityOrders() As CEquityOrder = GetEquityOrders(oDP, nRec, oTradePlan)

        ' Get the margin (exposure per unit)
        Dim nLoop As Integer
        Dim nNumParms As Integer
        Dim oSimulationMethod As CSimulationMethodBase
        ' Exposure of the expected legs with a unit multiplier; each method's dollar size is later
        ' divided by it to get whole units.
        Dim dExposure As Double = CTradeStats.Margin(aoEquityOrders, 1.0F)
        Dim dTradeSize As Double
        Dim dFractionalSizePerUnit As Double

        ' Build the default trade size data.
        ReDim atTradeSizeDetails(0 To oEquity.SimulationMethods.Count - 1)
        For nLoop = 0 To oEquity.SimulationMethods.Count - 1

            ' Save the basic descriptive data for the simulation method.
            oSimulationMethod = oEquity.SimulationMethods.Item(nLoop)
            atTradeSizeDetails(nLoop).bEnabled = oSimulationMethod.Enabled
            atTradeSizeDetails(nLoop).sName = oSimulationMethod.Name

            ' If there are no simulation results available then the disabled state is set.
            If atEquityResults Is Nothing Then
                atTradeSizeDetails(nLoop).bEnabled = False

                ' Only get active methods
            ElseIf oSimulationMethod.Enabled Then

                ' Set the simulation parameters to optimized parameters
                If Not atEquityResults(nLoop).tOptimizedParams.afValues Is Nothing Then
                    ' Optimized values are applied only when their count matches the method's
                    ' parameter count; otherwise the method keeps its current parameters.
                    If oSimulationMethod.NumParameters = atEquityResults(nLoop).tOptimizedParams.afValues.Length Then

                        For nNumParms = 0 To oSimulationMethod.NumParameters - 1
                            oSimulationMethod.ParameterValue(nNumParms) = atEquityResults(nLoop).tOptimizedParams.afValues(nNumParms)
                        Next nNumParms
                    End If
                End If

                ' Update data needed for position sizing calculations
                '       Equity
                atTradeSizeDetails(nLoop).dEquity = atEquityResults(nLoop).dCurrentEquity
                ' The stored equity is reported in dEquity first and only then replaced by live
                ' account equity for the sizing calculation.
                atEquityResults(nLoop).dCurrentEquity = mdEquity

                '       Leverage
                If tTradeSizeParams.nLeverage <> 0 Then
                    ' Converts leverage to a margin fraction, 100 / n / 100 = 1 / n; for example,
                    ' leverage 4 gives 0.25. A leverage of 0 leaves the stored margin untouched.
                    atEquityResults(nLoop).dMargin = 100.0 / tTradeSizeParams.nLeverage / 100.0
                End If

                '       Amount invested
                atEquityResults(nLoop).dABSInvested = mdAllocated

                '       Minimum dollars/trade
                tEquityParams.dblStartingBalance = mdStartingBalance

                ' Get the estimated position size
                dTradeSize = oEquity.PerformInvestmentMethod(oSimulationMethod, oDP, tEquityParams,
                                                                atEquityResults(nLoop), moEquityOrder,
                                                                aoEquityOrders, Nothing)
                ' With zero exposure the size is forced to 0. Otherwise, for example, 1234.7
                ' dollars over an exposure of 10.5 gives 117.59, which Fix truncates to 117 units.
                If dExposure <> 0 Then
                    dFractionalSizePerUnit = dTradeSize / dExposure
                Else
                    dFractionalSizePerUnit = 0
                End If
                ' Round the fractional quantity down.
                dFractionalSizePerUnit = Fix(dFractionalSizePerUnit)

                ' If the value is not negative return it.
                If dFractionalSizePerUnit < 0 Then dFractionalSizePerUnit = 0
                atTradeSizeDetails(nLoop).dTradeSize = dFractionalSizePerUnit
                ' After a successful calculation, the entry stays enabled only if the simulation
                ' reports that its constraints were met.
                atTradeSizeDetails(nLoop).bEnabled = atEquityResults(nLoop).bConstraintsMet
            Else
                atTradeSizeDetails(nLoop).bEnabled = False
            End If
        Next

        Return oEquity.SimulationMethods.Count

    End Function

    ''' <summary>
    ''' dTradeSize starts at 0, so the sizing branch always runs. In percent mode with non-leveraged
    ''' instruments, leverage multiplies the size; for example, 10 percent of 50000 equity times
    ''' leverage 2 over an exposure of 25 gives 400. Zero or negative exposure leaves the size at 0.
    ''' </summary>
    Friend Function GetDefaultMethodQuantity(ByVal oDP As CNSDPBase, _
                                     ByVal nRec As Integer, _
                                     ByVal tTradeSizeParams As TypeTradeSizeParameters, _
                                     ByVal oProfileINI As CIni, ByVal oTradePlan As ITradePlan) As Integer

        Dim dTradeSize As Double
        ' Get the (single) equityorder
        Dim aoEquityOrder() As CEquityOrder = GetEquityOrders(oDP, nRec, oTradePlan)
        Dim dExposure As Double = CTradeStats.Margin(aoEquityOrder, 1.0F)

        If dTradeSize <= 0 Then
            If tTradeSizeParams.bManualPercent Then
                If dExposure > 0 Then
                    If CSymbolUtils.LeveragedInstrument(oDP.SymbolType) Then
                        If dExposure <> 0 Then
                            dTradeSize = tTradeSizeParams.dManualSize / 100.0F * mdEquity / _
                                    dExposure
                        End If
                    Else
                        If dExposure <> 0 Then
                            dTradeSize = tTradeSizeParams.dManualSize / 100.0F * mdEquity * tTradeSizeParams.nLeverage / _
                                dExposure
                        End If
                    End If
                End If
            Else
                ' Outside percent mode the manual size is taken as a unit count directly.
                dTradeSize = tTradeSizeParams.dManualSize
            End If
        End If

        ' If the value is not negative return it.
        If dTradeSize < 0 Then dTradeSize = 0

        ' Rounding happens before truncation, so with rounding on, 380 becomes 400 and not 300.
        dTradeSize = RoundQuantity(tTradeSizeParams, dTradeSize)
        Return CInt(Fix(dTradeSize))

    End Function

    ''' <summary>
    ''' bUserDefault chooses between the user's default method and the selected method; names are
    ''' matched case-insensitively, and an unrecognised name yields 0.
    ''' </summary>
    Friend Function VTGetMethodQuantity(ByVal oDP As CNSDPBase, _
                                ByVal tTradeSizeParams As TypeTradeSizeParameters, _
                                ByVal bUserDefault As Boolean) As Integer

        Dim dTradeSize As Double
        Dim sMethod As String

        ' Determine what method to use.
        If bUserDefault Then
            sMethod = tTradeSizeParams.sDefaultMethod
        Else
            sMethod = tTradeSizeParams.sVTSelectedMethod
        End If

        ' Get the size, conversion factor & then return the amount.
        Select Case sMethod.ToUpper
            Case "FixedTradeSize".ToUpper
                dTradeSize = tTradeSizeParams.dFixedTradeSize

            Case "FixedAmount".ToUpper
                ' Both computed methods need a positive current price. Leveraged instruments
                ' divide dollars by the per-unit margin; others multiply by leverage and divide by
                ' price, so 10000 at leverage 1 and price 50 gives 200.
                If moEquityOrder.fCurrentPrice > 0 Then
                    If CSymbolUtils.LeveragedInstrument(oDP.SymbolType) Then
                        If moEquityOrder.dMargin <> 0 Then
                            dTradeSize = tTradeSizeParams.dFixedAmount / moEquityOrder.dMargin
                        End If
                    Else
                        If moEquityOrder.fCurrentPrice <> 0 Then
                            dTradeSize = tTradeSizeParams.dFixedAmount * tTradeSizeParams.nLeverage / moEquityOrder.fCurrentPrice
                        End If
                    End If
                End If


            Case "PercentOfequity".ToUpper
                If moEquityOrder.fCurrentPrice > 0 Then
                    If CSymbolUtils.LeveragedInstrument(oDP.SymbolType) Then
                        If moEquityOrder.dMargin <> 0 Then
                            ' For example, 2 percent of 100000 equity over a margin of 500 gives 4
                            ' contracts.
                            dTradeSize = tTradeSizeParams.dPercentOfEQuity / 100.0F * mdEquity / _
                                        moEquityOrder.dMargin
                        End If
                    Else

                        If moEquityOrder.fCurrentPrice <> 0 Then
                            dTradeSize = tTradeSizeParams.dPercentOfEQuity / 100.0F * mdEquity * tTradeSizeParams.nLeverage / _
                                        moEquityOrder.fCurrentPrice
                        End If

                    End If
                End If

        End Select

        ' If the value is not negative return it.
        If dTradeSize < 0 Then dTradeSize = 0

        dTradeSize = RoundQuantity(tTradeSizeParams, dTradeSize)
        Return CInt(Fix(dTradeSize))

    End Function

    ''' <summary>
    ''' dBuyingPower is passed in two argument positions and discarded afterwards; only equity,
    ''' starting balance and allocated dollars are kept.
    ''' </summary>
    Friend Sub UpdateAccount(ByVal sAccountName As String)

        Dim dBuyingPower As Double

        ' Get current account information
        moOrderSupport.GetAccountSupport(sAccountName, dBuyingPower, mdEquity, dBuyingPower, mdStartingBalance, mdAllocated)

        ' Compute current allocation percent
        mfAllocatedPercent = CSng((mdAllocated / mdEquity)) * 100

        ' Get the current number of units to enter as 1% of the beginning of the trade.
        If moEquityOrder.nSymbolType = enuSymbolType.enuSymbolTypeStock Then
            mfCurrentQuantity = 100
        Else
            mfCurrentQuantity = 1
        End If

        ' Start out at 50% allocated
        mfStartAllocation = 50

    End Sub

    ''' <summary>
    ''' Follows the same percent and leverage rules as GetDefaultMethodQuantity but gets exposure
    ''' through Margin. Percent results are truncated before rounding, and the value is returned as
    ''' a Double without a final Fix.
    ''' </summary>
    Friend Function CalculateManualQuantity(ByVal tTradeSizeParams As TypeTradeSizeParameters, ByVal oDP As CNSDPBase, ByVal oTradePlan As ITradePlan, ByVal nRec As Integer) As Double

        Dim dManualQuantity As Double
        Dim dManualPriceDiv As Double
        ' Get the (single) equityorder
        dManualPriceDiv = Margin(oDP, nRec, oTradePlan)
        If tTradeSizeParams.bManualPercent Then
            ' Zero or negative exposure leaves the percent-based quantity at 0.
            If dManualPriceDiv > 0 Then
                If CSymbolUtils.LeveragedInstrument(oDP.SymbolType) Then
                    If dManualPriceDiv <> 0 Then
                        dManualQuantity = Fix(tTradeSizeParams.dManualSize / 100.0F * mdEquity / _
                                           dManualPriceDiv)
                    End If
                Else
                    If dManualPriceDiv <> 0 Then
                        dManualQuantity = Fix(tTradeSizeParams.dManualSize / 100.0F * mdEquity * _
                                            tTradeSizeParams.nLeverage / dManualPriceDiv)
                    End If
                End If
            End If
        Else
            dManualQuantity = tTradeSizeParams.dManualSize
        End If

        dManualQuantity = RoundQuantity(tTradeSizeParams, dManualQuantity)
        Return dManualQuantity

    End Function


    ''' <summary>
    ''' Applies the round-lot snap only when the parameters ask for rounding.
    ''' </summary>
    Friend Function RoundQuantity(ByVal tTradeSizeParams As TypeTradeSizeParameters, ByVal dTradeSize As Double) As Double
        If tTradeSizeParams.bRound Then
            RoundQuantity = CInt(ROUND_LOT_DIVISOR * dTradeSize) / ROUND_LOT_DIVISOR
        Else
            RoundQuantity = dTradeSize
        End If
    End Function

    ''' <summary>
    ''' Returns 0 when the trade plan yields no leg orders for the record, because the function
    ''' value is never assigned.
    ''' </summary>
    Friend Function Margin(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal oTradePlan As ITradePlan) As Double

        ' Get the (single) equityorder
        Dim aoEquityOrder() As CEquityOrder = GetEquityOrders(oDP, nRec, oTradePlan)
        If Not aoEquityOrder Is Nothing AndAlso aoEquityOrder.Length > 0 Then

            ' Get the margin
            Margin = CTradeStats.Margin(aoEquityOrder, 1.0F)
        End If

    End Function

    ''' <summary>
    ''' Seeded by UpdateAccount according to the symbol type.
    ''' </summary>
    Friend Property CurrentTradeSize() As Single
        Get
            Return mfCurrentQuantity
        End Get
        Set(ByVal value As Single)
            mfCurrentQuantity = value
        End Set
    End Property

    Friend ReadOnly Property StartAllocation() As Single
        Get
            Return mfStartAllocation
        End Get
    End Property

    Friend ReadOnly Property AllocatedPercent() As Single
        Get
            Return mfAllocatedPercent
        End Get
    End Property

    Friend ReadOnly Property Equity() As Double
        Get
            Return mdEquity
        End Get
    End Property

    Friend ReadOnly Property EquityOrder() As CEquityOrder
        Get
            Return moEquityOrder
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the data source or record number is rejected, or when no leg orders
    ''' result. Only legs that the plan expects on its current step and that have a non-zero
    ''' quantity percentage become orders. Each order is priced at the plan's recent order level for
    ''' that leg.
    ''' </summary>
    Private Function GetEquityOrders(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal oTradePlan As ITradePlan) As CEquityOrder()

        Dim colOrders As List(Of CEquityOrder)
        Dim dEntryPrice As Double
        Dim oLegInfos As Dictionary(Of Integer, IOrderClassInfo)
        Dim nLeg As Integer
        Dim oStep As ITradeStep
        Dim oEquityOrder As CEquityOrder
        Dim oLegInfo As IOrderClassInfo

        colOrders = New List(Of CEquityOrder)

        ' Validate the DP & record number.
        If oDP Is Nothing OrElse oDP.NumRec < nRec OrElse nRec < 0 Then Return Nothing

        ' Only collect legs if there are steps defined.
        If oTradePlan.NumSteps > 0 Then

            ' Get a reference to the current step
            oStep = oTradePlan.Steps(oTradePlan.CurrentStep)

            ' Get a collection of legs which are executed on the current step.
            oLegInfos = oTradePlan.GetExpectedLegs(oTradePlan.CurrentStep, oDP, nLeg)

            ' For each leg create an order.
            For Each oLegInfo In oLegInfos.Values

                ' Only add positions which will occur
                If oLegInfo.QuantityPercent <> 0.0F Then

                    ' Get the entry price
                    dEntryPrice = oTradePlan.GetRecentOrderLevel(oLegInfo.LegID, oDP, nRec)

                    ' Create the equity order
                    oEquityOrder = CreateEquityOrder(oLegInfo, oDP, nRec, dEntryPrice)

                    ' Update the advisor
                    oEquityOrder.nADV = moEquityOrder.nADV

                    ' Add the leg if it is valid.
                    If Not oEquityOrder Is Nothing Then colOrders.Add(oEquityOrder)
                End If
            Next oLegInfo
        End If

        ' Create an equity order array if any orders were found.
        If colOrders.Count > 0 Then
            ' The function's own return value is sized to the list and filled from it, so callers
            ' get an array only when at least one order exists.
            ReDim GetEquityOrders(0 To colOrders.Count - 1)
            colOrders.CopyTo(GetEquityOrders)
        End If

    End Function

    ''' <summary>
    ''' Call and put legs that carry an option contract are sized as options on the contract symbol,
    ''' with the record's close as the underlyer price. Any other leg uses the data source's own
    ''' symbol, with margin taken from its profit data when that data exists.
    ''' </summary>
    Private Function CreateEquityOrder(ByVal oLegInfo As IOrderClassInfo, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal dEntryPrice As Double) As CEquityOrder

        If (oLegInfo.OrderClass = IOrder.enuOrderClass.enuCall OrElse oLegInfo.OrderClass = IOrder.enuOrderClass.enuPut) AndAlso Not oLegInfo.OptionContract Is Nothing Then
            CreateEquityOrder = New CEquityOrder

            With CreateEquityOrder
                .dDate = oDP.Date(nRec)
                .sSymbol = oLegInfo.OptionContract.Symbol
                .sExchange = "CTradeSize.CreateEquityOrder: Unknown exchange"
                .sCountry = oDP.Country
                .nSymbolType = enuSymbolType.enuSymbolTypeOption
                .fCurrentPrice = CSng(dEntryPrice)
                .fUnderlyerPrice = oDP.Close(nRec)
                ' Quantity is the leg's share of one unit; for example, a QuantityPercent of 50
                ' gives 0.5.
                .fQuantity = 1.0F * (oLegInfo.QuantityPercent / 100.0F)
            End With

        Else
            CreateEquityOrder = New CEquityOrder
            With CreateEquityOrder
                .dDate = oDP.Date(nRec)
                .sSymbol = oDP.Symbol
                .sExchange = oDP.Exchange
                .sCountry = oDP.Country
                .nSymbolType = oDP.SymbolType
                .fCurrentPrice = CSng(dEntryPrice)
                .fQuantity = 1.0F * (oLegInfo.QuantityPercent / 100.0F)
                If Not oDP.ProfitData Is Nothing Then .dMargin = oDP.ProfitData.Margin
            End With
        End If
    End Function


End Class
