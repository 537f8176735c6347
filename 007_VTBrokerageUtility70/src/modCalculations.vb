Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modGlobals
Imports VTBase70.modBaseUtility

''' <summary>
''' Provides functions to calculate margins and open profit/loss values of positions.
''' </summary>
Public Module modCalculations

    ''' <summary>
    ''' Margin money tied up by a position: per-unit margin times quantity, with the Single quantity
    ''' widened to Double. For example, 3 units at a 1500 margin give 4500. On a filtered exception
    ''' it returns 0.
    ''' </summary>
    Public Function CalcMarginBasedInvestment(ByVal fQuantity As Single, ByVal dMargin As Double) As Double
        Const METHOD_NAME As String = NAMESPACE_NAME & ".CalcMarginBasedInvestment"
        Const WHERE_AM_I As String = "modCalculations : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            CalcMarginBasedInvestment = dMargin * fQuantity
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Margin for holding fQuantity of oOption, found by building a one-element throwaway position
    ''' and handing it to CTradeStats.Margin with a factor of 1. Returns 0 when no daily record
    ''' matches, when the option data has no contract for the symbol, or on any exception.
    ''' </summary>
    Public Function CalcOptionsMargin(ByVal oOption As IOption, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fQuantity As Single, ByVal dPrice As Double) As Double
        Const METHOD_NAME As String = NAMESPACE_NAME & ".CalcOptionsMargin"
        Const WHERE_AM_I As String = "modCalculations : " & METHOD_NAME

        Try
            ' check for hourly bases dp
            Dim oDP1 As CNSDPBase
            Dim nRec1 As Integer
            ' Option data is read from a daily series. A minute-based oDP is swapped for its daily
            ' companion (compression 1), and nRec is remapped by matching the bar's date; other
            ' periodicities are used as they are.
            If oDP.Periodicity = enuPeriodicity.enuPeriodMinutes Then
                oDP1 = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
                nRec1 = oDP1.FindRecordByDate(oDP.Date(nRec))
                ' No daily bar for that date means no option record to read, so the margin is
                ' reported as 0.
                If nRec1 < 0 Then
                    CalcOptionsMargin = 0
                    Exit Function
                End If
            Else
                oDP1 = oDP
                nRec1 = nRec
            End If

            ' find the option contract
            Dim oContract As IOptionContract
            oContract = oDP1.OptionData.GetOptionContract(oOption.Symbol)
            ' With no matching contract, the function skips to the end and returns its default of
            ' 0.
            If Not oContract Is Nothing Then

                ' create a dummy position
                Dim oPositionInfo As New CPositionInfo(oDP1, False)
                oPositionInfo.Symbol = oOption.Symbol
                oPositionInfo.Country = oDP.Country
                oPositionInfo.Exchange = "CTradeplanManager.CreatePositionInfo: Unknown exchange"
                oPositionInfo.SymbolType = enuSymbolType.enuSymbolTypeOption
                oPositionInfo.EntryPrice = dPrice
                oPositionInfo.Bid = oContract.Bid
                oPositionInfo.Ask = oContract.Ask
                oPositionInfo.Volume = oContract.Volume
                oPositionInfo.Contract = oOption
                oPositionInfo.Quantity = fQuantity

                ' calculate stock price
                If dPrice <> 0 Then
                    ' With a nonzero price, the underlying's entry price is worked out by
                    ' PositionValueToPrice from the position value Quantity * dPrice (2 × 3.5 = 7,
                    ' for instance). The call also takes the close at nRec, and StockPriceAtEntry
                    ' is passed as its final argument.
                    VTUtility70.modOptionsUtils.PositionValueToPrice(oPositionInfo.Quantity * dPrice,
                        New CPositionInfo() {oPositionInfo}, oDP1, nRec1, oDP.Close(nRec), True,
                        oPositionInfo.StockPriceAtEntry)
                Else
                    ' In both branches the close comes from the original oDP at nRec, not from the
                    ' daily series or the remapped record.
                    oPositionInfo.StockPriceAtEntry = oDP.Close(nRec)
                End If

                ' calculate margin
                CalcOptionsMargin = VTUtility70.CTradeStats.Margin(New CPositionInfo() {oPositionInfo}, 1.0F)
            End If
        Catch ex As Exception
            ' Unlike the other methods here, this catches every exception, not only those the
            ' native filter accepts, and logs WHERE_AM_I as context.
            LogError(ex, Err.Number, Err.Description, WHERE_AM_I)
        End Try
    End Function

    ''' <summary>
    ''' Open profit/loss of a position at dClose plus the margin it ties up, handed to RoundPrice
    ''' with 0.01. Forex positions are converted through the exchange rate in their data series'
    ''' profit data; other types are scaled by the position's PriceFactor.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, ByVal dClose As Double, ByVal fQuantity As Single, _
            ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double
        Const METHOD_NAME As String = NAMESPACE_NAME & ".CalcMarginBasedOpenPL"
        Const WHERE_AM_I As String = "modCalculations : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            Dim dOpenPL As Double
            If oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                Dim oSymbolInfo As INSSymbol
                oOTUtility.GetSymbolInfo(oPosition.Symbol, oPosition.Country, oSymbolInfo)
                ' The plain And evaluates both operands. If the symbol is not found or there are
                ' no transactions, dOpenPL stays 0 and the result is the margin investment alone.
                If Not oSymbolInfo Is Nothing And oPosition.NumTransactions > 0 Then
                    Dim oDP As CNSDPBase = oDataManager.GetDP(oSymbolInfo.Symbol, oSymbolInfo.Country, _
                        oSymbolInfo.Exchange, oSymbolInfo.SymbolType, oPosition.Periodicity, oPosition.Compression)
                    ' The rate has to be set, at the last transaction's date with dClose, before
                    ' ExchangeRate is read on the next line. The price difference is divided by
                    ' that rate.
                    oDP.ProfitData.SetExchangeRate(oPosition.Transactions(oPosition.NumTransactions - 1).dTransDate, dClose)
                    dOpenPL = (dClose - oPosition.EntryPrice) / oDP.ProfitData.ExchangeRate * oDP.ProfitData.PriceFactor * fQuantity
                End If
            Else
                ' Example: entry 100, close 105, PriceFactor 50 and quantity 2 give (105 − 100) ×
                ' 50 × 2 = 500. Adding a 1000 margin per unit (2000 in all) yields 2500.
                dOpenPL = (dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity
            End If
            dOpenPL = dOpenPL + CalcMarginBasedInvestment(fQuantity, oPosition.Margin)
            CalcMarginBasedOpenPL = COrderUtils.RoundPrice(dOpenPL, 0.01)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Order variant of the same calculation, with the sign reversed: ExecutionPrice minus dEntry.
    ''' For forex, the rate is set at the order's execution date with dEntry. There is no
    ''' transaction-count check; only a missing symbol leaves dOpenPL at 0.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oOrder As IOrder, ByVal dEntry As Double, ByVal fQuantity As Single, _
            ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double
        Const METHOD_NAME As String = NAMESPACE_NAME & ".CalcMarginBasedOpenPL"
        Const WHERE_AM_I As String = "modCalculations : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            Dim dOpenPL As Double
            If oOrder.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                Dim oSymbolInfo As INSSymbol
                oOTUtility.GetSymbolInfo(oOrder.Symbol, oOrder.Country, oSymbolInfo)
                If Not oSymbolInfo Is Nothing Then
                    Dim oDP As CNSDPBase = oDataManager.GetDP(oSymbolInfo.Symbol, oSymbolInfo.Country, _
                        oSymbolInfo.Exchange, oSymbolInfo.SymbolType, oOrder.Periodicity, oOrder.Compression)
                    oDP.ProfitData.SetExchangeRate(oOrder.ExecutionDate, dEntry)
                    dOpenPL = (oOrder.ExecutionPrice - dEntry) / oDP.ProfitData.ExchangeRate * oDP.ProfitData.PriceFactor * fQuantity
                End If
            Else
                dOpenPL = (oOrder.ExecutionPrice - dEntry) * oOrder.PriceFactor * fQuantity
            End If
            dOpenPL = dOpenPL + CalcMarginBasedInvestment(fQuantity, oOrder.Margin)
            CalcMarginBasedOpenPL = COrderUtils.RoundPrice(dOpenPL, 0.01)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Same as the first overload without forex conversion: every symbol type is scaled by the
    ''' position's PriceFactor.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, ByVal dClose As Double, ByVal fQuantity As Single) As Double
        Const METHOD_NAME As String = NAMESPACE_NAME & ".CalcMarginBasedOpenPL"
        Const WHERE_AM_I As String = "modCalculations : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            Dim dOpenPL As Double = (dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity
            dOpenPL = dOpenPL + CalcMarginBasedInvestment(fQuantity, oPosition.Margin)
            CalcMarginBasedOpenPL = COrderUtils.RoundPrice(dOpenPL, 0.01)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Field-free form taking every input as a number. For example, entry 10, close 12, factor 1,
    ''' quantity 100 and margin 5 give 200 + 500 = 700.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal dEntryPrice As Double, ByVal dMargin As Double, ByVal dPriceFactor As Double, _
            ByVal dClose As Double, ByVal fQuantity As Single) As Double
        Const METHOD_NAME As String = NAMESPACE_NAME & ".CalcMarginBasedOpenPL"
        Const WHERE_AM_I As String = "modCalculations : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            Dim dOpenPL As Double = (dClose - dEntryPrice) * dPriceFactor * fQuantity
            dOpenPL = dOpenPL + CalcMarginBasedInvestment(fQuantity, dMargin)
            CalcMarginBasedOpenPL = COrderUtils.RoundPrice(dOpenPL, 0.01)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Quantity times close with no entry price subtracted, so the result is the holding's market
    ''' value handed to RoundPrice with 0.01. For example, 100 × 12.345 = 1234.5.
    ''' </summary>
    Public Function CalcStocksOpenPL(ByVal fQuantity As Single, ByVal dClose As Double) As Double
        Const METHOD_NAME As String = NAMESPACE_NAME & ".CalcStocksOpenPL"
        Const WHERE_AM_I As String = "modCalculations : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            CalcStocksOpenPL = COrderUtils.RoundPrice(fQuantity * dClose, 0.01)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function
End Module
