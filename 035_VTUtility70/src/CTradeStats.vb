' Estimates the margin a set of stock and option positions needs, values such sets at entry, at
' market data records or at a chosen underlying price, and searches for the underlying price at
' which a set reaches a target value. Both order-array Margin overloads turn their input into
' CPositionInfo records and parse option symbols into a COption contract. They then hand the
' records to the CPositionInfo overload. That overload starts from the sum of per-position margins
' and tries to lower it by pricing groups of two to four positions as recognised strategies
' through MarginEx and its per-size helpers. PositionValueToPriceBinSearch drives the recursive
' BinSearch, which evaluates PositionValueWithIV at midpoints; that function subtracts error,
' spread and commissions from the model value. Each public function wraps its work in a filtered
' Catch; when the filter accepts an exception, it is logged and the function returns 0 or False.
Imports System.Reflection.MethodBase
Imports VTBase70.modOTError
Imports VTBase70

''' <summary>
''' Has only Shared members and no fields, so no state survives between calls.
''' </summary>
Public Class CTradeStats
    ''' <summary>
    ''' Builds one CPositionInfo per equity order, priced at the order's current price, and returns
    ''' the combined margin from the CPositionInfo overload; Nothing or an empty array gives 0.
    ''' </summary>
    Public Shared Function Margin(ByVal aoEquityOrders() As VTBase70.CEquityOrder, ByVal fStocksLeverage As Single) As Double
		Dim sDetail As String = String.Empty

		Try
			If (aoEquityOrders Is Nothing) OrElse (aoEquityOrders.Length = 0) Then Return 0
			' Every order yields exactly one position, so j always equals i and the array is
			' filled completely.
			Dim aoPositions(aoEquityOrders.Length - 1) As VTBase70.CPositionInfo
			Dim oContract As VTBase70.IOption
			Dim i, j As Integer, sUnderlyer As String
			j = 0
            For i = 0 To aoEquityOrders.Length - 1
                With aoEquityOrders(i)
                    aoPositions(j) = New VTBase70.CPositionInfo(Nothing, True)
                    ' When the order trades on another symbol, the position takes its symbol,
                    ' country, exchange and type from oTradeOnSymbolX instead of from the order.
                    If .oTradeOnSymbolX Is Nothing Then
                        aoPositions(j).Symbol = .sSymbol
                        aoPositions(j).Country = .sCountry
                        aoPositions(j).Exchange = .sExchange
                        aoPositions(j).SymbolType = .nSymbolType
                    Else
                        aoPositions(j).Symbol = .oTradeOnSymbolX.sSymbol
                        aoPositions(j).Country = .oTradeOnSymbolX.sCountry
                        aoPositions(j).Exchange = .oTradeOnSymbolX.sExchange
                        aoPositions(j).SymbolType = .oTradeOnSymbolX.nSymbolType
                    End If
                    aoPositions(j).EntryPrice = .fCurrentPrice
                    aoPositions(j).Quantity = .fQuantity
                    ' Option positions get a contract parsed from the symbol text; MarginEx2 to
                    ' MarginEx4 read its strike, call flag, expiry and underlying.
                    ' StockPriceAtEntry is the underlyer price because MarginEx1 and MarginEx2
                    ' compute out-of-the-money amounts from it.
                    If aoPositions(j).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                        oContract = New VTBase70.COption
                        ' The parsed underlying symbol is read from sUnderlyer after the call and
                        ' stored on the contract.
                        ParseOptionSymbol(aoPositions(j).Symbol, oContract.Call, sUnderlyer, oContract.ExpirationDate, oContract.StrikePrice)
                        oContract.UnderlyingSymbol = sUnderlyer
                        aoPositions(j).Contract = oContract
                        aoPositions(j).StockPriceAtEntry = .fUnderlyerPrice
                    Else
                        aoPositions(j).Contract = Nothing
                        aoPositions(j).Margin = .dMargin
                        aoPositions(j).StockPriceAtEntry = .fCurrentPrice
                    End If
                    j = j + 1
                End With
            Next i
            Return CTradeStats.Margin(aoPositions, fStocksLeverage)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
        End Try
    End Function
    ''' <summary>
    ''' Same conversion as the equity-order overload, but for a trade plan. Only entries with nStep
    ''' 0 become positions, and entries without oTradeOnSymbolX take the symbol, country and
    ''' exchange passed in.
    ''' </summary>
    Public Shared Function Margin(ByVal aoOrderTradePlan() As VTBase70.COrderTradePlan, ByVal fStocksLeverage As Single, _
            ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Double
		Dim sDetail As String = String.Empty

		Try
			If (aoOrderTradePlan Is Nothing) OrElse (aoOrderTradePlan.Length = 0) Then Return 0
            Dim nCount1, i As Integer, oContract As VTBase70.IOption
            Dim sUnderlyer As String
            ' The first pass only counts step-0 entries so the array can be sized exactly.
            For i = 0 To aoOrderTradePlan.Length - 1
                If aoOrderTradePlan(i).nStep = 0 Then nCount1 = nCount1 + 1
            Next i
            ' With no step-0 entries nCount1 is 0, the array is empty and the core overload
            ' returns 0.
            Dim aoPositions(nCount1 - 1) As VTBase70.CPositionInfo
            ' nCount1 is reused from here on as the fill index.
            nCount1 = 0
            For i = 0 To aoOrderTradePlan.Length - 1
                With aoOrderTradePlan(i)
                    If .nStep = 0 Then
                        aoPositions(nCount1) = New VTBase70.CPositionInfo(Nothing, True)
                        aoPositions(nCount1).EntryPrice = .fPrice
                        aoPositions(nCount1).Quantity = .fQuantity
                        ' Positions on the plan's own symbol use the plan price as both entry and
                        ' stock price and take the entry's own dMargin.
                        If .oTradeOnSymbolX Is Nothing Then
                            aoPositions(nCount1).Symbol = sSymbol
                            aoPositions(nCount1).Country = sCountry
                            aoPositions(nCount1).Exchange = sExchange
                            aoPositions(nCount1).SymbolType = .nSymbolType
                            aoPositions(nCount1).Margin = .dMargin
                            aoPositions(nCount1).StockPriceAtEntry = .fPrice
                        Else
                            aoPositions(nCount1).Symbol = .oTradeOnSymbolX.sSymbol
                            aoPositions(nCount1).Country = .oTradeOnSymbolX.sCountry
                            aoPositions(nCount1).Exchange = .oTradeOnSymbolX.sExchange
                            aoPositions(nCount1).SymbolType = .oTradeOnSymbolX.nSymbolType
                            aoPositions(nCount1).Margin = .oTradeOnSymbolX.dblMargin
                            aoPositions(nCount1).StockPriceAtEntry = .fUnderlyerPrice
                        End If
                        ' Only the plain option type gets a parsed contract; every other type,
                        ' warrant options included, is left with Contract = Nothing.
                        If aoPositions(nCount1).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                            oContract = New VTBase70.COption
                            ParseOptionSymbol(aoPositions(nCount1).Symbol, oContract.Call, sUnderlyer, oContract.ExpirationDate, oContract.StrikePrice)
                            oContract.UnderlyingSymbol = sUnderlyer
                            aoPositions(nCount1).Contract = oContract
                        Else
                            aoPositions(nCount1).Contract = Nothing
                        End If
                        nCount1 = nCount1 + 1
                    End If
                End With
            Next i
            Return CTradeStats.Margin(aoPositions, fStocksLeverage)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the lowest margin found for the set. The baseline is the sum of each position
    ''' margined alone; every split into one group of two to four positions plus the rest is then
    ''' tried, and a split replaces the baseline only when both parts are recognised by MarginEx.
    ''' </summary>
    Public Shared Function Margin(ByVal aoPositionsSrc() As VTBase70.CPositionInfo, ByVal fStocksLeverage As Single) As Double
		Dim sDetail As String = String.Empty

		Try
			' aoPositions is a scratch buffer for the current group and aoPositionsRem holds
			' everything outside it; both are resized for each group size.
			Dim aoPositions(0) As VTBase70.CPositionInfo, aoPositionsRem() As VTBase70.CPositionInfo
			Dim fMinQuantity As Single
			Dim dMargin, dMarginRem, dMarginMin As Double
			For i1 As Integer = 0 To aoPositionsSrc.Length - 1
				' Tracks the smallest absolute quantity, which is the chunk size FlattenPositions
				' splits to.
				If i1 = 0 OrElse Math.Abs(aoPositionsSrc(i1).Quantity) < fMinQuantity Then fMinQuantity = Math.Abs(aoPositionsSrc(i1).Quantity)
				aoPositions(0) = aoPositionsSrc(i1)
				' MarginEx with one position always succeeds via MarginEx1, so dMarginMin becomes
				' the sum of all single-position margins, taken before any flattening.
				If MarginEx(aoPositions, fStocksLeverage, dMargin) Then dMarginMin += dMargin
			Next i1
			If aoPositionsSrc.Length >= 2 Then
				Dim bFlatten As Boolean
				For i1 As Integer = 0 To aoPositionsSrc.Length - 1
					' bFlatten becomes True as soon as any position has a contract and an absolute
					' quantity other than the minimum. Once True it stays True, because the first
					' branch requires it to be False.
					If bFlatten = False AndAlso (aoPositionsSrc(i1).Contract Is Nothing OrElse Math.Abs(aoPositionsSrc(i1).Quantity) = fMinQuantity) Then
						bFlatten = False
					Else
						bFlatten = True
					End If
				Next i1
				' The multi-leg helpers demand equal absolute quantities, so unequal positions are
				' split into equal chunks. aoPositionsSrc is ByVal here, so only this method's
				' local reference is replaced and the caller's array is untouched.
				If bFlatten Then FlattenPositions(aoPositionsSrc, fMinQuantity)
				ReDim aoPositions(1)
				' The remainder gets one slot for each position outside the pair.
				If aoPositionsSrc.Length - 2 - 1 >= -1 Then
					ReDim aoPositionsRem(aoPositionsSrc.Length - 2 - 1)
				Else
					ReDim aoPositionsRem(-1)
				End If
				' Every unordered pair is tried once (i2 starts after i1), and the remainder is
				' rebuilt in source order for each pair.
				For i1 As Integer = 0 To aoPositionsSrc.Length - 1
					For i2 As Integer = i1 + 1 To aoPositionsSrc.Length - 1
						aoPositions(0) = aoPositionsSrc(i1)
						aoPositions(1) = aoPositionsSrc(i2)
						Dim n As Integer = 0
						For iR As Integer = 0 To aoPositionsSrc.Length - 1
							If iR <> i1 AndAlso iR <> i2 Then
								aoPositionsRem(n) = aoPositionsSrc(iR)
								n = n + 1
							End If
						Next iR
						' A split counts only if both parts are priced, the total beats the
						' current minimum and the total is positive. Example: 100 shares at 50
						' with leverage 2 (2500) plus a short 55 call for 100 at 1.5 on a 50 stock
						' (650) start at 3150. The pair priced by MarginEx2 gives 2500 + 100 * 5 =
						' 3000 with an empty remainder, so 3000 is kept.
						If MarginEx(aoPositions, fStocksLeverage, dMargin) AndAlso _
								MarginEx(aoPositionsRem, fStocksLeverage, dMarginRem) AndAlso _
								dMargin + dMarginRem < dMarginMin AndAlso dMargin + dMarginRem > 0 Then dMarginMin = dMargin + dMarginRem
					Next i2
				Next i1
			End If
			' Triples are tried the same way; with three positions the remainder is empty and
			' MarginEx returns True with 0 for it.
			If aoPositionsSrc.Length >= 3 Then
				ReDim aoPositions(2)
				If aoPositionsSrc.Length - 3 - 1 >= -1 Then
					ReDim aoPositionsRem(aoPositionsSrc.Length - 3 - 1)
				Else
					ReDim aoPositionsRem(-1)
				End If
				For i1 As Integer = 0 To aoPositionsSrc.Length - 1
					For i2 As Integer = i1 + 1 To aoPositionsSrc.Length - 1
						For i3 As Integer = i2 + 1 To aoPositionsSrc.Length - 1
							aoPositions(0) = aoPositionsSrc(i1)
							aoPositions(1) = aoPositionsSrc(i2)
							aoPositions(2) = aoPositionsSrc(i3)
							Dim n As Integer = 0
							For iR As Integer = 0 To aoPositionsSrc.Length - 1
								If iR <> i1 AndAlso iR <> i2 AndAlso iR <> i3 Then
									aoPositionsRem(n) = aoPositionsSrc(iR)
									n = n + 1
								End If
							Next iR
							If MarginEx(aoPositions, fStocksLeverage, dMargin) AndAlso _
									MarginEx(aoPositionsRem, fStocksLeverage, dMarginRem) AndAlso _
									dMargin + dMarginRem < dMarginMin AndAlso dMargin + dMarginRem > 0 Then dMarginMin = dMargin + dMarginRem
						Next i3
					Next i2
				Next i1
			End If
			' Groups of four follow the same rule; for six positions, for example, a group of four
			' leaves a pair that must itself be a recognised pair.
			If aoPositionsSrc.Length >= 4 Then
				ReDim aoPositions(3)
				If aoPositionsSrc.Length - 4 - 1 >= -1 Then
					ReDim aoPositionsRem(aoPositionsSrc.Length - 4 - 1)
				Else
					ReDim aoPositionsRem(-1)
				End If
				For i1 As Integer = 0 To aoPositionsSrc.Length - 1
					For i2 As Integer = i1 + 1 To aoPositionsSrc.Length - 1
						For i3 As Integer = i2 + 1 To aoPositionsSrc.Length - 1
							For i4 As Integer = i3 + 1 To aoPositionsSrc.Length - 1
								aoPositions(0) = aoPositionsSrc(i1)
								aoPositions(1) = aoPositionsSrc(i2)
								aoPositions(2) = aoPositionsSrc(i3)
								aoPositions(3) = aoPositionsSrc(i4)
								Dim n As Integer = 0
								For iR As Integer = 0 To aoPositionsSrc.Length - 1
									If iR <> i1 AndAlso iR <> i2 AndAlso iR <> i3 AndAlso iR <> i4 Then
										aoPositionsRem(n) = aoPositionsSrc(iR)
										n = n + 1
									End If
								Next iR
								If MarginEx(aoPositions, fStocksLeverage, dMargin) AndAlso _
										MarginEx(aoPositionsRem, fStocksLeverage, dMarginRem) AndAlso _
										dMargin + dMarginRem < dMarginMin AndAlso dMargin + dMarginRem > 0 Then dMarginMin = dMargin + dMarginRem
							Next i4
						Next i3
					Next i2
				Next i1
			End If
			' Each split has exactly one group and its remainder, and MarginEx rejects arrays
			' longer than four. So with nine or more positions after flattening no split
			' qualifies, and the single-position sum is returned.
			Return dMarginMin
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
	End Function
	''' <summary>
	''' Dispatches on group size: an empty group succeeds with margin 0, sizes one to four go to the
	''' matching helper, and larger groups report failure. dMargin is reset first, so a failed call
	''' leaves it 0.
	''' </summary>
	Private Shared Function MarginEx(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
		dMargin = Nothing
		Select Case aoPositions.Length
			Case 0 : Return True
			Case 1 : Return MarginEx1(aoPositions, fStockLeverage, dMargin)
			Case 2 : Return MarginEx2(aoPositions, fStockLeverage, dMargin)
			Case 3 : Return MarginEx3(aoPositions, fStockLeverage, dMargin)
			Case 4 : Return MarginEx4(aoPositions, fStockLeverage, dMargin)
			Case Else : Return False
		End Select
	End Function
	''' <summary>
	''' Margin of a single position: a per-share amount chosen by symbol type, times the absolute
	''' quantity. It always returns True.
	''' </summary>
	Private Shared Function MarginEx1(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
		Dim dOptionIntrinsics, dMarginPerShare, dComputedMargin1 As Double
		With aoPositions(0)
			Select Case .SymbolType
				' Cash, index, fund, stock and stock or index warrants are margined at the entry
				' price divided by the leverage; for example, 50 with leverage 2 gives 25 per
				' share.
				Case enuSymbolType.enuSymbolTypeInvalid, enuSymbolType.enuSymbolTypeCash, enuSymbolType.enuSymbolTypeIndex, _
						enuSymbolType.enuSymbolTypeFund, enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeWarrantStock, enuSymbolType.enuSymbolTypeWarrantIndex
					dMarginPerShare = .EntryPrice / fStockLeverage
				' Bonds, futures and spreads use the per-unit Margin stored on the position
				' instead of a price.
				Case enuSymbolType.enuSymbolTypeBond, enuSymbolType.enuSymbolTypeStockSpread, enuSymbolType.enuSymbolTypeFutureSpread, enuSymbolType.enuSymbolTypeFutureBoxSpread, enuSymbolType.enuSymbolTypeFuture
					dMarginPerShare = .Margin
				Case enuSymbolType.enuSymbolTypeOption, enuSymbolType.enuSymbolTypeWarrantOptionCall, enuSymbolType.enuSymbolTypeWarrantOptionPut
					' A long option is margined at its full premium.
					If .Quantity >= 0 Then
						dMarginPerShare = .EntryPrice
					Else
						' Out-of-the-money amount, floored at 0: the strike minus the stock price
						' for a call, the stock price minus the strike for a put.
						dOptionIntrinsics = Math.Max(0.0#, TIIf(.Contract.Call, 1.0#, -1.0#) * (.Contract.StrikePrice - .StockPriceAtEntry))
						dComputedMargin1 = 0.2 * .StockPriceAtEntry - dOptionIntrinsics
						Dim dComputedMargin2 As Double = 0.1 * .StockPriceAtEntry
						Dim dComputedMargin3 As Double = 2.5
						' Example: a short call at 1.5 with strike 55 on a 50 stock is 5 out of
						' the money, so max(0.2*50 - 5 = 5, 0.1*50 = 5, 2.5) = 5. The per-share
						' margin is 1.5 + 5 = 6.5, and quantity -100 gives 650.
						dMarginPerShare = .EntryPrice + Math.Max(dComputedMargin1, Math.Max(dComputedMargin2, dComputedMargin3))
					End If
				Case Else
					dMarginPerShare = .EntryPrice
			End Select
			' Math.Abs makes short and long quantities add margin alike.
			dMargin = Math.Abs(.Quantity) * dMarginPerShare
		End With
		Return True
	End Function
	''' <summary>
	''' Prices a pair as a stock-with-option combination or as a two-option spread; it returns False
	''' when the pair fits none of the patterns.
	''' </summary>
	Private Shared Function MarginEx2(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
		dMargin = Nothing
		' Pairs are only recognised when both legs have the same absolute size; unequal legs are
		' why Margin flattens first.
		If Math.Abs(aoPositions(0).Quantity) <> Math.Abs(aoPositions(1).Quantity) Then Return False
		Dim oPositionStock, oPositionOption As VTBase70.CPositionInfo
		' Exactly one leg must be an option for the stock-and-option cases; if both or neither are
		' options, both stay Nothing and this block is skipped.
		If aoPositions(0).SymbolType <> enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(1).SymbolType = enuSymbolType.enuSymbolTypeOption Then
			oPositionStock = aoPositions(0)
			oPositionOption = aoPositions(1)
		ElseIf aoPositions(1).SymbolType <> enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(0).SymbolType = enuSymbolType.enuSymbolTypeOption Then
			oPositionStock = aoPositions(1)
			oPositionOption = aoPositions(0)
		End If
		Dim aoPositionsEx() As VTBase70.CPositionInfo
		If oPositionStock IsNot Nothing AndAlso oPositionOption IsNot Nothing Then
			' The option must be written on the paired stock's symbol.
			If oPositionStock.Symbol <> oPositionOption.Contract.UnderlyingSymbol Then Return False
			' AndAlso binds tighter than OrElse, so this matches long stock with a short call, or
			' short stock with a long put.
			If oPositionStock.Quantity > 0 AndAlso oPositionOption.Contract.Call AndAlso oPositionOption.Quantity < 0 OrElse _
					oPositionStock.Quantity < 0 AndAlso Not oPositionOption.Contract.Call AndAlso oPositionOption.Quantity > 0 Then
				Dim dOptionIntrinsics As Double = Math.Max(0.0F, TIIf(oPositionOption.Contract.Call, 1.0F, -1.0F) * (oPositionOption.Contract.StrikePrice - oPositionOption.StockPriceAtEntry))
				ReDim aoPositionsEx(0)
				aoPositionsEx(0) = oPositionStock
				MarginEx1(aoPositionsEx, fStockLeverage, dMargin)
				' Adds the option's out-of-the-money amount per share to the stock margin: 2500 +
				' 100 * 5 = 3000 in the example under Margin.
				dMargin = dMargin + Math.Abs(oPositionOption.Quantity) * dOptionIntrinsics
				Return True
			End If
			' Long stock with a long put, or short stock with a long call: stock margin plus the
			' premium paid, which is positive because the option quantity is positive.
			If oPositionStock.Quantity > 0 AndAlso Not oPositionOption.Contract.Call AndAlso oPositionOption.Quantity > 0 OrElse _
					oPositionStock.Quantity < 0 AndAlso oPositionOption.Contract.Call AndAlso oPositionOption.Quantity > 0 Then
				ReDim aoPositionsEx(0)
				aoPositionsEx(0) = oPositionStock
				MarginEx1(aoPositionsEx, fStockLeverage, dMargin)
				dMargin = dMargin + oPositionOption.Quantity * oPositionOption.EntryPrice
				Return True
			End If
		End If
		Dim oPos0, oPos1 As VTBase70.CPositionInfo
		' Two options must share an underlying; if no spread rule below matches, the pair is
		' rejected.
		If aoPositions(0).SymbolType = enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(1).SymbolType = enuSymbolType.enuSymbolTypeOption Then
			If aoPositions(0).Contract.UnderlyingSymbol <> aoPositions(1).Contract.UnderlyingSymbol Then Return False
			If aoPositions(0).Contract.Call AndAlso aoPositions(1).Contract.Call Then
				' A call spread needs one long and one short leg; oPos0 is always the long one.
				If aoPositions(0).Quantity > 0 AndAlso aoPositions(1).Quantity < 0 OrElse _
						aoPositions(0).Quantity < 0 AndAlso aoPositions(1).Quantity > 0 Then
					If aoPositions(0).Quantity > 0 Then
						oPos0 = aoPositions(0)
						oPos1 = aoPositions(1)
					Else
						oPos0 = aoPositions(1)
						oPos1 = aoPositions(0)
					End If
					' The long leg must expire no earlier than the short leg, otherwise the pair
					' falls through to the put checks and fails.
					If oPos0.Contract.ExpirationDate >= oPos1.Contract.ExpirationDate Then
						Dim dOptionSpreadIntrinsic As Single = Math.Max(oPos0.Contract.StrikePrice - oPos1.Contract.StrikePrice, 0)
						' Example: long 100 calls at strike 50 for 3, short 100 at strike 45 for
						' 5: spread max(50-45, 0) = 5, so margin = 500 + 300 - 500 = 300.
						dMargin = oPos0.Quantity * dOptionSpreadIntrinsic + oPos0.Quantity * oPos0.EntryPrice + oPos1.Quantity * oPos1.EntryPrice
						Return True
					End If
				End If
			End If
			' Put spreads mirror call spreads, with the strike difference taken short minus long.
			If Not aoPositions(0).Contract.Call AndAlso Not aoPositions(1).Contract.Call Then
				If aoPositions(0).Quantity > 0 AndAlso aoPositions(1).Quantity < 0 OrElse _
						aoPositions(0).Quantity < 0 AndAlso aoPositions(1).Quantity > 0 Then
					If aoPositions(0).Quantity > 0 Then
						oPos0 = aoPositions(0)
						oPos1 = aoPositions(1)
					Else
						oPos0 = aoPositions(1)
						oPos1 = aoPositions(0)
					End If
					If oPos0.Contract.ExpirationDate >= oPos1.Contract.ExpirationDate Then
						Dim dOptionSpreadIntrinsic As Single = Math.Max(oPos1.Contract.StrikePrice - oPos0.Contract.StrikePrice, 0)
						dMargin = oPos0.Quantity * dOptionSpreadIntrinsic + oPos0.Quantity * oPos0.EntryPrice + oPos1.Quantity * oPos1.EntryPrice
						Return True
					End If
				End If
			End If
			' Two short puts are margined at the larger of their single margins rather than the
			' sum.
			If Not aoPositions(0).Contract.Call AndAlso Not aoPositions(1).Contract.Call AndAlso aoPositions(0).Quantity < 0 AndAlso aoPositions(1).Quantity < 0 Then
				Dim dMargin0, dMargin1 As Double
				ReDim aoPositionsEx(0)
				aoPositionsEx(0) = aoPositions(0)
				MarginEx1(aoPositionsEx, fStockLeverage, dMargin0)
				ReDim aoPositionsEx(0)
				aoPositionsEx(0) = aoPositions(1)
				MarginEx1(aoPositionsEx, fStockLeverage, dMargin1)
				dMargin = Math.Max(dMargin0, dMargin1)
				Return True
			End If
		End If
		Return False
	End Function
	''' <summary>
	''' Prices one non-option plus two options on the same underlying, expiry and size; two patterns
	''' are accepted and anything else returns False.
	''' </summary>
	Private Shared Function MarginEx3(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
		dMargin = Nothing
		Dim oPositionStock As VTBase70.CPositionInfo
		Dim oPositionLong, oPositionShort As VTBase70.CPositionInfo
		' The two options are taken in array order; which one is long is settled below from the
		' quantity signs, not from this order.
		If aoPositions(0).SymbolType <> enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(1).SymbolType = enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(2).SymbolType = enuSymbolType.enuSymbolTypeOption Then
			oPositionStock = aoPositions(0) : oPositionLong = aoPositions(1) : oPositionShort = aoPositions(2)
		ElseIf aoPositions(0).SymbolType = enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(1).SymbolType <> enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(2).SymbolType = enuSymbolType.enuSymbolTypeOption Then
			oPositionStock = aoPositions(1) : oPositionLong = aoPositions(0) : oPositionShort = aoPositions(2)
		ElseIf aoPositions(0).SymbolType = enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(1).SymbolType = enuSymbolType.enuSymbolTypeOption AndAlso aoPositions(2).SymbolType <> enuSymbolType.enuSymbolTypeOption Then
			oPositionStock = aoPositions(2) : oPositionLong = aoPositions(0) : oPositionShort = aoPositions(1)
		Else : Return False
		End If
		' Both options must share an expiration.
		If oPositionLong.Contract.ExpirationDate <> oPositionShort.Contract.ExpirationDate Then Return False
		If oPositionLong.Contract.UnderlyingSymbol <> oPositionShort.Contract.UnderlyingSymbol OrElse _
				oPositionLong.Contract.UnderlyingSymbol <> oPositionStock.Symbol Then Return False
		' Absolute quantities are compared, so all three positions must have the same size.
		If Math.Abs(oPositionStock.Quantity) <> Math.Abs(oPositionLong.Quantity) OrElse Math.Abs(oPositionStock.Quantity) <> Math.Abs(oPositionShort.Quantity) Then Return False
		Dim oPositionPut, oPositionCall As VTBase70.CPositionInfo
		' Whatever the names suggest, oPositionPut gets the option with positive quantity and
		' oPositionCall the one with negative quantity; their actual types are checked in the
		' tests that follow.
		If oPositionLong.Quantity > 0 AndAlso oPositionShort.Quantity < 0 Then
			oPositionPut = oPositionLong : oPositionCall = oPositionShort
		ElseIf oPositionShort.Quantity > 0 AndAlso oPositionLong.Quantity < 0 Then
			oPositionPut = oPositionShort : oPositionCall = oPositionLong
		Else : Return False
		End If
		' Long stock, long put and short call with the put strike at or below the call strike: net
		' cost of all three legs. Example: 100 shares at 50 (5000) + long put 100 at 2 (200) +
		' short call -100 at 1.5 (-150) = 5050.
		If oPositionStock.Quantity > 0 AndAlso Not oPositionPut.Contract.Call AndAlso oPositionCall.Contract.Call AndAlso _
				oPositionPut.Contract.StrikePrice <= oPositionCall.Contract.StrikePrice Then
			dMargin = oPositionStock.Quantity * oPositionStock.EntryPrice + oPositionPut.Quantity * oPositionPut.EntryPrice + oPositionCall.Quantity * oPositionCall.EntryPrice
			Return True
		ElseIf oPositionStock.Quantity < 0 AndAlso oPositionPut.Contract.Call AndAlso Not oPositionCall.Contract.Call AndAlso _
				oPositionPut.Contract.StrikePrice = oPositionCall.Contract.StrikePrice Then
			' Half the short stock value plus the short leg's strike over the stock price (added
			' once, not per share) plus both premiums. Example: short 100 at 50 gives 2500; strike
			' 50 adds 0; a long call 100 at 2 and a short put -100 at 2.5 give 2500 + 200 - 250 =
			' 2450.
			dMargin = 0.5 * -oPositionStock.Quantity * oPositionStock.EntryPrice + Math.Max(oPositionCall.Contract.StrikePrice - oPositionStock.EntryPrice, 0) + _
					oPositionPut.Quantity * oPositionPut.EntryPrice + oPositionCall.Quantity * oPositionCall.EntryPrice
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Prices four options on one underlying, expiry and absolute size as one of several four-leg
	''' patterns; it returns False if none fits.
	''' </summary>
	Private Shared Function MarginEx4(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
		dMargin = Nothing
		' Any non-option leg rules the group out.
		If aoPositions(0).SymbolType <> enuSymbolType.enuSymbolTypeOption OrElse aoPositions(1).SymbolType <> enuSymbolType.enuSymbolTypeOption OrElse _
				aoPositions(2).SymbolType <> enuSymbolType.enuSymbolTypeOption OrElse aoPositions(3).SymbolType <> enuSymbolType.enuSymbolTypeOption Then _
			Return False
		If aoPositions(0).Contract.ExpirationDate <> aoPositions(1).Contract.ExpirationDate OrElse _
				aoPositions(0).Contract.ExpirationDate <> aoPositions(2).Contract.ExpirationDate OrElse _
				aoPositions(0).Contract.ExpirationDate <> aoPositions(3).Contract.ExpirationDate Then Return False
		If aoPositions(0).Contract.UnderlyingSymbol <> aoPositions(1).Contract.UnderlyingSymbol OrElse _
				aoPositions(0).Contract.UnderlyingSymbol <> aoPositions(2).Contract.UnderlyingSymbol OrElse _
				aoPositions(0).Contract.UnderlyingSymbol <> aoPositions(3).Contract.UnderlyingSymbol Then Return False
		' As in the three-leg case, absolute quantities must be equal.
		If Math.Abs(aoPositions(0).Quantity) <> Math.Abs(aoPositions(1).Quantity) OrElse _
				Math.Abs(aoPositions(0).Quantity) <> Math.Abs(aoPositions(2).Quantity) OrElse _
				Math.Abs(aoPositions(0).Quantity) <> Math.Abs(aoPositions(3).Quantity) Then Return False

		Dim oPosCallLow As VTBase70.CPositionInfo, oPosCallHigh As VTBase70.CPositionInfo
		Dim oPosPutLow As VTBase70.CPositionInfo, oPosPutHigh As VTBase70.CPositionInfo

		' Despite the names, positive quantities fill oPosCallLow then oPosCallHigh, and negative
		' ones fill oPosPutLow then oPosPutHigh, in array order; they are long and short legs of
		' either option type.
		For i As Integer = 0 To aoPositions.Length - 1
			If aoPositions(i).Quantity > 0 Then
				If oPosCallLow Is Nothing Then
					oPosCallLow = aoPositions(i)
				Else
					oPosCallHigh = aoPositions(i)
				End If
			ElseIf aoPositions(i).Quantity < 0 Then
				If oPosPutLow Is Nothing Then
					oPosPutLow = aoPositions(i)
				Else
					oPosPutHigh = aoPositions(i)
				End If
			End If
		Next i
		' Exactly two long and two short legs are needed; a zero quantity or a three-to-one split
		' leaves a slot empty.
		If oPosCallLow Is Nothing OrElse oPosCallHigh Is Nothing OrElse oPosPutLow Is Nothing OrElse oPosPutHigh Is Nothing Then Return False

		' All four legs of one type, both shorts at one strike, and the longs equally spaced on
		' either side: margin is the net premium. Example: long 45 call at 6, two short 50 calls
		' at 3, long 55 call at 1, 100 each: 600 - 300 - 300 + 100 = 100.
		If oPosCallLow.Contract.Call = oPosCallHigh.Contract.Call AndAlso oPosCallLow.Contract.Call = oPosPutLow.Contract.Call AndAlso _
				oPosCallLow.Contract.Call = oPosPutHigh.Contract.Call AndAlso _
				oPosPutLow.Contract.StrikePrice = oPosPutHigh.Contract.StrikePrice AndAlso _
				((oPosCallLow.Contract.StrikePrice > oPosPutLow.Contract.StrikePrice AndAlso oPosCallHigh.Contract.StrikePrice < oPosPutLow.Contract.StrikePrice) OrElse _
				(oPosCallLow.Contract.StrikePrice < oPosPutLow.Contract.StrikePrice AndAlso oPosCallHigh.Contract.StrikePrice > oPosPutLow.Contract.StrikePrice)) AndAlso _
				oPosPutLow.Contract.StrikePrice - oPosCallLow.Contract.StrikePrice = _
				oPosCallHigh.Contract.StrikePrice - oPosPutLow.Contract.StrikePrice Then
			dMargin = (oPosCallLow.Quantity * oPosCallLow.EntryPrice + oPosCallHigh.Quantity * oPosCallHigh.EntryPrice + _
					oPosPutLow.Quantity * oPosPutLow.EntryPrice + oPosPutHigh.Quantity * oPosPutHigh.EntryPrice)
			Return True
		End If
		' All four legs of one type, both longs at one strike and the shorts equally spaced around
		' it.
		If oPosCallLow.Contract.Call = oPosCallHigh.Contract.Call AndAlso oPosCallLow.Contract.Call = oPosPutLow.Contract.Call AndAlso _
				oPosCallLow.Contract.Call = oPosPutHigh.Contract.Call AndAlso _
				oPosCallLow.Contract.StrikePrice = oPosCallHigh.Contract.StrikePrice AndAlso _
				((oPosPutLow.Contract.StrikePrice > oPosCallLow.Contract.StrikePrice AndAlso oPosPutHigh.Contract.StrikePrice < oPosCallLow.Contract.StrikePrice) OrElse _
				(oPosPutLow.Contract.StrikePrice < oPosCallLow.Contract.StrikePrice AndAlso oPosPutHigh.Contract.StrikePrice > oPosCallLow.Contract.StrikePrice)) AndAlso _
				oPosCallLow.Contract.StrikePrice - oPosPutLow.Contract.StrikePrice = _
				oPosPutHigh.Contract.StrikePrice - oPosCallLow.Contract.StrikePrice Then
			' Strike spacing (not scaled by quantity) plus net premium. Example: two long 50 calls
			' at 3, short 45 at 6, short 55 at 1, 100 each: 5 + 600 - 600 - 100 = -95; Margin
			' discards non-positive totals.
			dMargin = Math.Abs(oPosCallLow.Contract.StrikePrice - oPosPutLow.Contract.StrikePrice) + oPosCallLow.Quantity * oPosCallLow.EntryPrice + oPosCallHigh.Quantity * oPosCallHigh.EntryPrice + _
					oPosPutLow.Quantity * oPosPutLow.EntryPrice + oPosPutHigh.Quantity * oPosPutHigh.EntryPrice
			Return True
		End If

		' Sort the legs by type; a later leg overwrites an earlier one of the same kind, so two
		' longs of one type leave one slot Nothing.
		Dim oPosLongCall As VTBase70.CPositionInfo, oPosLongPut As VTBase70.CPositionInfo
		Dim oPosShortCall As VTBase70.CPositionInfo, oPosShortPut As VTBase70.CPositionInfo
		If oPosCallLow.Contract.Call Then oPosLongCall = oPosCallLow Else oPosLongPut = oPosCallLow
		If oPosCallHigh.Contract.Call Then oPosLongCall = oPosCallHigh Else oPosLongPut = oPosCallHigh
		If oPosPutLow.Contract.Call Then oPosShortCall = oPosPutLow Else oPosShortPut = oPosPutLow
		If oPosPutHigh.Contract.Call Then oPosShortCall = oPosPutHigh Else oPosShortPut = oPosPutHigh
		' The mixed patterns need one long call, one long put, one short call and one short put.
		If oPosLongCall IsNot Nothing AndAlso oPosLongPut IsNot Nothing AndAlso _
				oPosShortCall IsNot Nothing AndAlso oPosShortPut IsNot Nothing Then
			' Long call at the short put's strike and long put at the short call's strike, with
			' the long call's strike lower: net premium only.
			If oPosLongCall.Contract.StrikePrice = oPosShortPut.Contract.StrikePrice AndAlso _
					oPosLongPut.Contract.StrikePrice = oPosShortCall.Contract.StrikePrice AndAlso _
					oPosLongCall.Contract.StrikePrice < oPosShortCall.Contract.StrikePrice Then
				dMargin = (oPosCallLow.Quantity * oPosCallLow.EntryPrice + oPosCallHigh.Quantity * oPosCallHigh.EntryPrice + _
						oPosPutLow.Quantity * oPosPutLow.EntryPrice + oPosPutHigh.Quantity * oPosPutHigh.EntryPrice)
				Return True
			ElseIf oPosLongCall.Contract.StrikePrice = oPosShortPut.Contract.StrikePrice AndAlso _
					oPosLongPut.Contract.StrikePrice = oPosShortCall.Contract.StrikePrice AndAlso _
					oPosLongCall.Contract.StrikePrice > oPosShortCall.Contract.StrikePrice Then
				' Same strike pairing but with the long call's strike higher: the larger of 102%
				' of net premium and the strike gap times quantity. Example: net premium 400 and
				' strikes 55/50 with 100 each give max(408, 500) = 500.
				Dim dMargin1 As Double = 1.02 * (oPosCallLow.Quantity * oPosCallLow.EntryPrice + oPosCallHigh.Quantity * oPosCallHigh.EntryPrice + _
						oPosPutLow.Quantity * oPosPutLow.EntryPrice + oPosPutHigh.Quantity * oPosPutHigh.EntryPrice)
				Dim dMargin2 As Double = oPosLongCall.Quantity * (oPosLongCall.Contract.StrikePrice - oPosShortCall.Contract.StrikePrice)
				dMargin = Math.Max(dMargin1, dMargin2)
				Return True
			Else
				' Any other mix: quantity times the long strikes minus the short strikes.
				dMargin = oPosLongCall.Quantity * (oPosLongCall.Contract.StrikePrice + oPosLongPut.Contract.StrikePrice - oPosShortCall.Contract.StrikePrice - oPosShortPut.Contract.StrikePrice)
				Return True
			End If
		End If
		Return False
	End Function
	''' <summary>
	''' Replaces the array with clones whose quantities are split into chunks of fMinQuantity,
	''' keeping each sign; ByRef lets the resized array reach the caller.
	''' </summary>
	Private Shared Sub FlattenPositions(ByRef aoPositionsSrc() As VTBase70.CPositionInfo, ByVal fMinQuantity As Single)
		Dim aoPositions As New List(Of VTBase70.CPositionInfo)
		Dim fQuantity, fQuantityX As Single
		' A minimum of 0 or less (any zero-quantity position) would never end the chunking, so the
		' array is left as is.
		If fMinQuantity <= 0 Then Exit Sub
		For i As Integer = 0 To aoPositionsSrc.Length - 1
			fQuantity = aoPositionsSrc(i).Quantity
			fQuantityX = Math.Abs(aoPositionsSrc(i).Quantity)
			' Example with minimum 100: -250 becomes -100, -100, -50. 196 becomes 100, 100,
			' because 96 exceeds 95% of the chunk and is rounded up, after which -4 ends the loop.
			' A remainder below 5% of the chunk is dropped.
			Do While fQuantityX >= fMinQuantity * 0.05F
				Dim oPos As VTBase70.CPositionInfo = aoPositionsSrc(i).Clone
				oPos.Quantity = TIIf(fQuantityX > fMinQuantity * 0.95, TIIf(fQuantity > 0, fMinQuantity, -fMinQuantity), TIIf(fQuantity > 0, fQuantityX, -fQuantityX))
				aoPositions.Add(oPos)
				fQuantityX = fQuantityX - fMinQuantity
			Loop
		Next i
		' Positions with zero quantity produce no chunk and so vanish from the result.
		ReDim aoPositionsSrc(aoPositions.Count - 1)
		aoPositions.CopyTo(aoPositionsSrc)
	End Sub
	''' <summary>
	''' Sum of Quantity * EntryPrice, so short legs subtract; Nothing or an empty array gives 0.
	''' </summary>
	Public Shared Function PositionValueAtEntry(ByVal aoPositions() As VTBase70.CPositionInfo) As Double
		Dim sDetail As String = String.Empty
		Dim o As VTBase70.CPositionInfo, d As Double

		Try
			If aoPositions Is Nothing Then Return 0.0#
			For i As Integer = 0 To aoPositions.Length - 1
				o = aoPositions(i)
				d = d + (o.Quantity * o.EntryPrice)
			Next i
			Return d
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
	End Function
	''' <summary>
	''' Values the set at record nRec of oDP: options at their last price from the daily series,
	''' positions on oDP's own symbol at the close of nRec.
	''' </summary>
	Public Shared Function PositionValue(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Double
		Dim sDetail As String = String.Empty
		Dim o As VTBase70.CPositionInfo, d As Double
		Dim dDate As Date, oDPCustom As CNSDPBase, nRecX As Integer

		Try
			If aoPositions Is Nothing Then Return 0.0#
			dDate = oDP.Date(nRec)
			' In simulation or replay the lookup date is clamped to goGlobals.OT_Now; the close at
			' nRec used below is not clamped.
			If goGlobals.Mode = enuMode.SIMULATION_MODE OrElse goGlobals.Mode = enuMode.REPLAY_MODE Then
				If dDate > goGlobals.OT_Now Then dDate = goGlobals.OT_Now
			End If
			' Option prices come from the daily series derived from oDP, so nRecX indexes that
			' series, not oDP.
			oDPCustom = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
			nRecX = oDPCustom.FindRecordByDate(dDate)
			' No daily record for the date makes the whole set worth 0.
			If nRecX < 0 Then Return 0.0#
			For i As Integer = 0 To aoPositions.Length - 1
				o = aoPositions(i)
				If o.SymbolType = enuSymbolType.enuSymbolTypeOption Then
					d = d + (o.Quantity * o.OptionLast(oDPCustom, nRecX))
				ElseIf oDP.Symbol = aoPositions(i).Symbol Then
					d = d + (o.Quantity * oDP.Close(nRec))
				Else
					' Non-option positions on any other symbol raise NotImplementedException.
					Throw New System.NotImplementedException("Positions not based on underlyer!")
				End If
			Next i
			Return d
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
	End Function
	''' <summary>
	''' Values the set as if the underlying traded at fPrice on dDate. Options go through
	''' CalculateOptionValue with rate and IV from the daily record for that date; everything else
	''' is Quantity * fPrice, whatever its symbol.
	''' </summary>
	Public Shared Function PositionValue(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal oDP As CNSDPBase, ByVal dDate As Date, ByVal fPrice As Single) As Double
		Dim sDetail As String = String.Empty
		Dim d As Double, fOptionPrice As Single, nRecX As Integer

		Try
			If aoPositions Is Nothing Then Return 0.0#
			Dim oDPCustom As CNSDPBase = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
			nRecX = oDPCustom.FindRecordByDate(dDate)
			' Past OT_Now in simulation or replay, rate and IV come from the record at OT_Now,
			' while dDate still sets the time to expiry.
			If goGlobals.Mode = enuMode.SIMULATION_MODE OrElse goGlobals.Mode = enuMode.REPLAY_MODE Then
				If dDate > goGlobals.OT_Now Then nRecX = oDPCustom.FindRecordByDate(goGlobals.OT_Now)
			End If
			If nRecX < 0 Then Return 0.0#
			For i As Integer = 0 To aoPositions.Length - 1
				Dim po As VTBase70.CPositionInfo = aoPositions(i)
				If po.SymbolType = enuSymbolType.enuSymbolTypeOption Then
					CalculateOptionValue(po.Contract.Call, fPrice, po.Contract.StrikePrice, po.Interest(nRecX), po.IV(nRecX), dDate, po.Contract.ExpirationDate, fOptionPrice)
					d = d + po.Quantity * fOptionPrice
				Else
					d = d + po.Quantity * fPrice
				End If
			Next i
			Return d
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
	End Function
	''' <summary>
	''' Model value of the set at fPriceUnderlier with IV shifted by fIVMultiplier, minus the error,
	''' spread and commission allowances. BinSearch evaluates this repeatedly, once per midpoint.
	''' </summary>
	Public Shared Function PositionValueWithIV(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal nDPRec As Integer, _
			ByVal fIVMultiplier As Single, ByVal dDate As Date, ByVal fPriceUnderlier As Single, _
			ByVal fCommissionsPerContract As Single, ByVal fError As Single, ByVal fBidAskSpread As Single) As Single
		Dim sDetail As String = String.Empty
		Dim fOptionCommissions As Single, fIV, fOptionPrice, fValue As Single

		Try
			' Commissions are only computed for a nonzero rate; otherwise they stay 0.
			If fCommissionsPerContract <> 0 Then fOptionCommissions = CalcOptionCommissions(aoPositions, fCommissionsPerContract)
			For i As Integer = 0 To aoPositions.Length - 1
				Dim po As VTBase70.CPositionInfo = aoPositions(i)
				If po.SymbolType = enuSymbolType.enuSymbolTypeOption Then
					' fIVMultiplier is a relative shift: 0.1 raises each option's IV by 10%, and
					' -0.2 lowers it by 20%.
					fIV = po.IV(nDPRec) * (1.0F + fIVMultiplier)
					CalculateOptionValue(po.Contract.Call, fPriceUnderlier, po.Contract.StrikePrice, _
							po.Interest(nDPRec), fIV, dDate, po.Contract.ExpirationDate, fOptionPrice)
					fValue = fValue + po.Quantity * fOptionPrice
				Else
					fValue = fValue + po.Quantity * fPriceUnderlier
				End If
			Next i
			' Commissions are subtracted twice. Example: value 1000, error 20, spread 30 and
			' commissions 5 give 1000 - 20 - 30 - 10 = 940.
			Return fValue - fError - fBidAskSpread - 2 * fOptionCommissions
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
	End Function
	''' <summary>
	''' Model value at fPriceUnderlier with no IV shift or costs, minus the entry value; for
	''' example, a model value of 1030 against an entry of 1000 gives 30. Passing this as fError to
	''' PositionValueWithIV at the same price and record brings that call back to the entry value
	''' less spread and commissions.
	''' </summary>
	Public Shared Function ErrorAtEntry(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal nDPRec As Integer, ByVal dDate As Date, ByVal fPriceUnderlier As Single) As Single
		Dim sDetail As String = String.Empty

		Try
			Return PositionValueWithIV(aoPositions, nDPRec, _
					0.0F, dDate, fPriceUnderlier, _
					0.0F, 0.0F, 0.0F) - CSng(PositionValueAtEntry(aoPositions))
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
	End Function
	''' <summary>
	''' Sums (Ask - Bid) times absolute quantity over every position, options or not; a caught
	''' exception returns 0.
	''' </summary>
	Public Shared Function CalcOptionBidAskSpread(ByVal aoPositions() As VTBase70.CPositionInfo) As Single
		Dim sDetail As String = String.Empty
		Dim fRetVal, fBidAskSpread As Single

		Try
			For i As Integer = 0 To aoPositions.Length - 1
				fBidAskSpread = fBidAskSpread + ((aoPositions(i).Ask - aoPositions(i).Bid) * Math.Abs(aoPositions(i).Quantity))
			Next i
			fRetVal = fBidAskSpread
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
		Return fRetVal
	End Function
	''' <summary>
	''' Counts contracts only for option positions, at 100 shares each, and multiplies by the rate;
	''' a caught exception returns 0.
	''' </summary>
	Public Shared Function CalcOptionCommissions(ByVal aoPositions() As VTBase70.CPositionInfo, _
			ByVal fCommissionPerContract As Single) As Single
		Dim sDetail As String = String.Empty
		Dim fRetVal As Single, nContracts As Integer

		Try
			For i As Integer = 0 To aoPositions.Length - 1
				If aoPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
					' CInt rounds each position separately, with halves going to the even number:
					' 150 shares give 2 contracts and 250 shares also give 2.
					nContracts = nContracts + CInt(Math.Abs(aoPositions(i).Quantity) / 100.0F)
				End If
			Next i
			fRetVal = fCommissionPerContract * nContracts
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
		Return fRetVal
	End Function
	''' <summary>
	''' Searches [fMin, fMax] for the underlying price at which PositionValueWithIV reaches
	''' fTargetValue. fPrice is written only when a stop rule is met; otherwise the result is False.
	''' </summary>
	Public Shared Function PositionValueToPriceBinSearch(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fTargetValue As Single, _
			ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal nDPRec As Integer, _
			ByVal dTickSize As Double, ByVal dDate As Date, ByVal fMin As Single, ByVal fMax As Single, _
			ByRef fPrice As Single) As Boolean
		Dim sDetail As String = String.Empty
		Dim fValue1, fValue2 As Single

		Try
			' Values at both ends are computed once and passed down, so BinSearch only evaluates
			' midpoints.
			fValue1 = PositionValueWithIV(aoPositions, nDPRec, _
					fIVMultiplier, dDate, fMin, _
					fCommissionPerContract, fErrorAtEntry, fBidAskSpread)
			fValue2 = PositionValueWithIV(aoPositions, nDPRec, _
					fIVMultiplier, dDate, fMax, _
					fCommissionPerContract, fErrorAtEntry, fBidAskSpread)
			Return BinSearch(aoPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, _
					dTickSize, dDate, fMin, fValue1, fMax, fValue2, 0, fPrice)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetail)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetail, False)
		End Try
	End Function
	''' <summary>
	''' Recursive bisection: it evaluates the midpoint, stops on a hit, and otherwise keeps the half
	''' whose endpoint values bracket the target, with fallbacks when neither half does.
	''' </summary>
	Private Shared Function BinSearch(ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fTargetValue As Single, _
			ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal nDPRec As Integer, _
			ByVal dTickSize As Double, ByVal dDate As Date, ByVal fPrice1 As Single, ByVal fValue1 As Single, ByVal fPrice2 As Single, ByVal fValue2 As Single, _
			ByVal nDepth As Integer, ByRef fPrice As Single) As Boolean
		Dim fPriceX, fValueX As Single
		' The midpoint is computed in Double and stored as Single.
		fPriceX = (fPrice2 + fPrice1) / 2.0#
		fValueX = PositionValueWithIV(aoPositions, nDPRec, _
				fIVMultiplier, dDate, fPriceX, _
				fCommissionPerContract, fErrorAtEntry, fBidAskSpread)
		' Three stop rules: value within 0.01 of the target, bracket narrower than one tick
		' (accepted even if the target is missed), or a zero target with the value within half a
		' tick of 0.
		If Math.Abs(fTargetValue - fValueX) < 0.01 OrElse Math.Abs(fPrice1 - fPrice2) < dTickSize OrElse _
				(fTargetValue = 0.0# AndAlso Math.Abs(fValueX) < dTickSize / 2.0#) Then
			fPrice = fPriceX
			Return True
		End If
		' The limit is checked after the stop test, so at most 27 midpoints (depths 0 to 26) are
		' evaluated before giving up.
		If nDepth > 25 Then Return False
		' Each flag says whether the target lies above that value, so differing flags mean the
		' target lies between the two values.
		Dim bIf1 As Boolean = fTargetValue > fValue1, bIf2 As Boolean = fTargetValue > fValue2, bIf3 As Boolean = fTargetValue > fValueX
		If bIf1 <> bIf3 Then
			Return BinSearch(aoPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPrice1, fValue1, fPriceX, fValueX, nDepth + 1, fPrice)
		ElseIf bIf3 <> bIf2 Then
			Return BinSearch(aoPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPriceX, fValueX, fPrice2, fValue2, nDepth + 1, fPrice)
		ElseIf fTargetValue = 0.0# AndAlso fValue1 < fValue2 Then
			Return BinSearch(aoPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPrice1, fValue1, fPriceX, fValueX, nDepth + 1, fPrice)
		ElseIf fTargetValue = 0.0# AndAlso fValue2 < fValue1 Then
			Return BinSearch(aoPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPriceX, fValueX, fPrice2, fValue2, nDepth + 1, fPrice)
		ElseIf Math.Abs(fValueX - fTargetValue) < 0.001 * Math.Abs(fValue1 - fTargetValue) Then
			Return BinSearch(aoPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPrice1, fValue1, fPriceX, fValueX, nDepth + 1, fPrice)
		ElseIf Math.Abs(fValueX - fTargetValue) < 0.001 * Math.Abs(fValue2 - fTargetValue) Then
			Return BinSearch(aoPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPriceX, fValueX, fPrice2, fValue2, nDepth + 1, fPrice)
		End If
	End Function
End Class
