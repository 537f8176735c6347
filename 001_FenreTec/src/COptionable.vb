' Holds the option data for one underlying symbol: a live chain of call and put contracts keyed by
' option symbol, a historical chain keyed the same way, and a table of daily history records
' holding implied volatility parameters and an interest rate. Live contracts come in through
' AddContract or Load from XML and go out through Save. Sort and SortHistorical copy the chains
' into arrays ordered by a comparer. GetSortedChainGroupedByDate splits those arrays by expiry,
' and GetContractsByInTheMoney walks the groups to pick a contract a set distance from the money,
' caching its answers. History must be loaded by BeginAddHistory, then AddHistoryRecord in
' ascending date order, then EndAddHistory, because the volatility and price lookups binary search
' for the latest record on or before a date. Most members log an exception only when
' FilterNativeException accepts it, and then return the default value of their type.
#Region " Imports "

Imports VTBase70
Imports VTUtility70
Imports VTVendorUtils70
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

#End Region

''' -----------------------------------------------------------------------------
''' <summary>
''' Non-standard object which keeps information about the optionable securities.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class COptionable
	Implements IOptionable

#Region " Variables "
	' values
	Private msSymbol As String
	''' <summary>
	''' Only stored and returned through SupportsOptions; nothing else in the class reads it.
	''' </summary>
	Private mbSupportOptions As Boolean

	' history
	Private matHistory() As TypeOptionableHistoryRecord
	''' <summary>
	''' matHistory holds daily records in ascending date order, as the BinarySearch lookups need.
	''' Between BeginAddHistory and EndAddHistory it carries unused slots past mnNumRecords, which
	''' counts the filled ones.
	''' </summary>
	Private mnNumRecords As Integer

	' real chain
	Private moCallChain As New SortedList(Of String, IOptionContract)   'collection of IOptionContract objects representing calls chain
	''' <summary>
	''' Both live chains are keyed by option symbol, so iterating Values yields symbol order, not
	''' date or strike order. A second contract with a symbol already present makes SortedList.Add
	''' throw.
	''' </summary>
	Private moPutChain As New SortedList(Of String, IOptionContract)	'collection of IOptionContract objects representing puts chain

	''' <summary>
	''' Only set and returned by the Updated property.
	''' </summary>
	Private mdUpdated As Date 'last time the object was updated

	Private mdMarketDate As Date

	' Sorted versions of Call and Put chains for sorting by (expiration date, strike)
	Private moSortedCall() As IOptionContract
	''' <summary>
	''' Copies of the chain values reordered by the active comparer. Sort rebuilds them whenever
	''' their length differs from the chain count, and Chain hands them out only while the lengths
	''' agree.
	''' </summary>
	Private moSortedPut() As IOptionContract

	''' <summary>
	''' Built lazily from the sorted arrays and reset only by ClearChain, so they keep the order the
	''' arrays had when they were first grouped.
	''' </summary>
	Private moSortedCallByDate As SortedList(Of Date, IOptionContract()) ' call chain sorted by expiration date and grouped by date
	Private moSortedPutByDate As SortedList(Of Date, IOptionContract()) ' put chain sorted by expiration date and grouped by date

	' cache off options as ITM/OTM searches decrease performance significantly
	Private mcolContracts As Dictionary(Of String, IOptionContract)

	' Sort options
	Private mnSortField As IOptionable.enuSortingField
	''' <summary>
	''' The last comparer a caller passed to Sort, kept so that passing an equal comparer again
	''' skips the re-sort.
	''' </summary>
	Private moComparer As IComparer
	''' <summary>
	''' Set when the sort field changes or the sorted arrays are rebuilt, and cleared once a sort
	''' actually runs.
	''' </summary>
	Private mbResort As Boolean

	' historical chain
	Private moHistCallChain As New SortedList(Of String, IOptionContract) 'collection of IOptionContract objects representing calls chain
	''' <summary>
	''' Historical chains keyed by symbol. AddHistContract keeps the first contract stored for a
	''' symbol and ignores later ones.
	''' </summary>
	Private moHistPutChain As New SortedList(Of String, IOptionContract)  'collection of IOptionContract objects representing puts chain

	' Sorted versions of historical Call and Put chains for sorting by (expiration date, strike)
	Private moHistSortedCall() As IOptionContract
	''' <summary>
	''' Rebuilt by SortHistorical and ordered there with COptionContractDateStrikeComparer.
	''' </summary>
	Private moHistSortedPut() As IOptionContract

#End Region

	''' <summary>
	''' The optionable of the underlying sSymbol, with empty chains and no history.
	''' </summary>
	Public Sub New(ByVal sSymbol As String)
		' Only the symbol is stored here. The chains start empty and matHistory stays Nothing
		' until BeginAddHistory runs.
		msSymbol = sSymbol
	End Sub

	' ==================================================================================
#Region " IOptionable "

	Public Property SupportsOptions() As Boolean Implements IOptionable.SupportsOptions
		Get
			Dim sNativeStack As String = String.Empty
			Try
				SupportsOptions = mbSupportOptions

			Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

			End Try
		End Get
		Set(ByVal Value As Boolean)
			mbSupportOptions = Value
		End Set
	End Property

	''' <summary>
	''' Callers must run Sort to get a comparer-ordered view. Once contracts are added or removed,
	''' the lengths no longer match and this falls back to the symbol-ordered SortedList values
	''' until Sort runs again.
	''' </summary>
	Public ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract) Implements IOptionable.Chain
		Get
			Dim sNativeStack As String = String.Empty
			Try
				If bCall Then
					If moSortedCall IsNot Nothing AndAlso moSortedCall.Length = moCallChain.Count Then
						Return moSortedCall

					Else
						Return moCallChain.Values
					End If

				Else
					If moSortedPut IsNot Nothing AndAlso moSortedPut.Length = moPutChain.Count Then
						Return moSortedPut

					Else
						Return moPutChain.Values
					End If
				End If

			Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

			End Try
		End Get
	End Property 'Chain

	''' <summary>
	''' returns the most ancient date for which the stock has a history record
	''' </summary>
	Public ReadOnly Property HistoryStartDate() As Date Implements IOptionable.HistoryStartDate
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Dim dRet As Date

				' Element 0 is the oldest record only because records are added in ascending date
				' order. With no records the result is Date.MinValue.
				If mnNumRecords <= 0 Then
					dRet = Date.MinValue

				Else
					dRet = matHistory(0).Date
				End If

				Return dRet
			Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

			End Try
		End Get
	End Property

	Public Property SortField() As IOptionable.enuSortingField Implements IOptionable.SortField
		Get
			Dim sNativeStack As String = String.Empty
			Try
				SortField = mnSortField

			Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

			End Try
		End Get
		Set(ByVal Value As IOptionable.enuSortingField)
			' Setting a different field flags a resort that Sort performs on its next call.
			' Setting the same value clears the flag.
			If Me.mnSortField <> Value Then mbResort = True Else mbResort = False
			mnSortField = Value
		End Set
	End Property

	Public Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer Implements IOptionable.GetIndexOf
		Dim sNativeStack As String = String.Empty
		Try
			If bCall Then
				' The returned index is a position in the symbol-ordered SortedList, not in the
				' sorted arrays that Chain may return.
				Return Me.GetIndexOfInChain(moCallChain, fStrike, dExpDate, bCall)

			Else
				Return Me.GetIndexOfInChain(moPutChain, fStrike, dExpDate, bCall)
			End If

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	''' <summary>
	''' A linear scan that compares strikes exactly as Single values and expirations by calendar day
	''' only. It returns -1 when the chain is Nothing or nothing matches; for example, strike 45
	''' expiring on a given day matches a contract expiring at any time on that day, but not one
	''' with strike 45.5.
	''' </summary>
	Private Function GetIndexOfInChain(ByVal oChain As SortedList(Of String, IOptionContract), _
				ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean _
				) As Integer
		If oChain Is Nothing Then Return -1
		Dim i As Integer
		For i = 0 To oChain.Count - 1
			With oChain.Item(oChain.Keys(i))
				If .Contract.StrikePrice = fStrike AndAlso .Contract.Call = bCall Then
					If .Contract.ExpirationDate.Date = dExpDate.Date Then
						Return i
					End If
				End If
			End With
		Next
		Return -1
	End Function

	' created option contract object, sets its parameters and adds it to the historical chain
	Public Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract Implements IOptionable.BuildHistContractFromOptionSymbol
		' On a successful parse the new contract is filled from the symbol parts with a unit of
		' 100 and stored in the historical chain. If that symbol is already stored,
		' AddHistContract keeps the older object and the new one is returned without being stored.
		' A symbol that does not parse gives Nothing.
		Dim sNativeStack As String = String.Empty
		Try
			Dim oContract As FenreTec.COptionContract
			Dim bCall As Boolean
			Dim sUnderlyer As String
			Dim dExpDate As Date
			Dim fStrike As Single

			oContract = New COptionContract()

			If modOptionsUtils.ParseOptionSymbol(sOptionSymbol, bCall, sUnderlyer, dExpDate, fStrike) Then
				With oContract.Contract
					.Call = bCall
					.Symbol = sOptionSymbol
					.StrikePrice = fStrike
					.ExpirationDate = dExpDate
					.UnderlyingSymbol = sUnderlyer
					.Unit = 100
					.IsFromRealChain = False
				End With

				AddHistContract(oContract)

			Else
				oContract = Nothing
			End If

			Return oContract

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	''' <summary>
	''' Memoizes GetContractsByInTheMoneyEx for each argument combination. Nothing results are
	''' cached too, so a failed lookup is not retried until the cache is dropped.
	''' </summary>
	Private Function GetContractsByInTheMoney(ByVal fAmount As Single, _
		ByVal bITM As Boolean, _
		ByVal nMoneyOffsetUnit As IOptionable.enuMoneyOffset, _
		ByVal nOffsetToCurrentExpDate As Integer, _
		ByVal nMonthIncrement As Integer, _
		ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal dDate As Date, _
		ByVal sUnderlyerSymbol As String _
		) As IOptionContract Implements IOptionable.GetContractsByInTheMoney
		Dim sKey As String
		If Me.mcolContracts IsNot Nothing Then
			' With 30 calls and 20 puts the limit is 250, and the cache is thrown away on the
			' first call that finds more than 250 entries. ClearChain and ClearHistChain also drop
			' it.
			Dim nLim As Integer = 5 * (Me.moPutChain.Count + Me.moCallChain.Count)
			If Me.mcolContracts.Count > nLim Then
				' we want to avoid it to grow too much
				Me.mcolContracts = Nothing
			End If
		End If

		If Me.mcolContracts Is Nothing Then
			Me.mcolContracts = New Dictionary(Of String, IOptionContract)(StringComparer.CurrentCultureIgnoreCase)
		End If

		' The key joins the default string conversions of every argument, plus whether dDate lies
		' before today, which decides between the historical and live paths. The dictionary
		' compares keys without regard to case.
		sKey = bCall & "; " & nMonthIncrement & "; " & bITM & "; " & fAmount & "; " & nMoneyOffsetUnit & "; " & _
			nOffsetToCurrentExpDate & "; " & fStockPrice & "; " & dDate & "; " & (dDate.Date < Now.Date) & "; " & sUnderlyerSymbol

		If Not Me.mcolContracts.ContainsKey(sKey) Then
			Me.mcolContracts.Add(sKey, GetContractsByInTheMoneyEx(fAmount, _
				bITM, _
				nMoneyOffsetUnit, _
				nOffsetToCurrentExpDate, _
				nMonthIncrement, _
				bCall, _
				fStockPrice, _
				dDate, _
				sUnderlyerSymbol))
		End If

		Return Me.mcolContracts.Item(sKey)

	End Function

	''' <summary>
	''' Picks a contract a number of chain positions away from the base contract nearest
	''' fStockPrice. Past dates are answered by BuildHistoricalContract. Otherwise the live chain is
	''' grouped by expiry, one expiry group is chosen, and the position within it comes from
	''' FindBaseContractIndex.
	''' </summary>
	Private Function GetContractsByInTheMoneyEx(ByVal fAmount As Single, _
		 ByVal bITM As Boolean, _
		 ByVal nMoneyOffsetUnit As IOptionable.enuMoneyOffset, _
		 ByVal nOffsetToCurrentExpDate As Integer, _
		 ByVal nMonthIncrement As Integer, _
		 ByVal bCall As Boolean, _
		 ByVal fStockPrice As Single, _
		 ByVal dDate As Date, _
		 ByVal sUnderlyerSymbol As String _
		  ) As IOptionContract
		Dim bAtMoney As Boolean
		Dim nExpDateIndex As Integer = 0
		Dim nITMOTMInMoney As Integer

		Dim oChainSortedPuts() As IOptionContract

		Dim oChainSortedByDateCalls As SortedList(Of Date, IOptionContract()) ' chain sorted by expiration date and grouped by date

		' nITMOTMInMoney is the count of positions to step away from the base contract. For strike
		' offsets it is derived from fAmount and bITM. For point and ATR offsets the stock price
		' is shifted by CInt of fAmount instead and the step is a single position. Any other unit
		' leaves the step at 0 and the price unchanged, so the base contract itself is picked.
		If nMoneyOffsetUnit = IOptionable.enuMoneyOffset.enuStrike Then
			nITMOTMInMoney = CInt(TIIf(bITM, fAmount, -fAmount))
		ElseIf nMoneyOffsetUnit = IOptionable.enuMoneyOffset.enuPoints OrElse nMoneyOffsetUnit = IOptionable.enuMoneyOffset.enuATR Then
			fStockPrice = fStockPrice + TIIf(bCall, -1, 1) * CInt(TIIf(bITM, fAmount, -fAmount))
			nITMOTMInMoney = TIIf(bITM, 1, -1)
		End If

		' For contracts with expiration date b4 today, we return content from the history. It may not be exact but it is
		' better than nothing.
		If dDate.Date < Now.Date Then
			Dim oOptionContract As COptionContract = New COptionContract()

			' The contract built here is added to the historical chain, so later
			' GetHistOptionContract calls with its symbol find it.
			If BuildHistoricalContract(bCall, _
					bITM, _
					nOffsetToCurrentExpDate, _
					nITMOTMInMoney, _
					nMonthIncrement, _
					fStockPrice, _
					dDate, _
					sUnderlyerSymbol, _
					oOptionContract) Then

				AddHistContract(oOptionContract)
				oOptionContract.Contract.IsFromRealChain = False
				Return oOptionContract

			Else
				Return Nothing
			End If

		End If

		' The option does not expire before today. Lets build the option from the current available chain.

		If Not Me.HasChain Then Return Nothing

		' GetComparer gives an ordering only for Default and InTheMoney. Under any other sort
		' field Sort applies no order, so nothing is returned.
		If mnSortField <> IOptionable.enuSortingField.Default AndAlso mnSortField <> IOptionable.enuSortingField.InTheMoney Then
			Return Nothing
		End If

		oChainSortedByDateCalls = Me.GetSortedChainGroupedByDate(bCall)

		If oChainSortedByDateCalls Is Nothing Then
			Return Nothing
		End If

		nExpDateIndex = 0
		' Skips expiry groups that lie within nOffsetToCurrentExpDate days of today. Example:
		' offset 7 with expiries 3 and 31 days away gives index 1. When no group lies beyond the
		' offset, the index stops at the group count and the check below returns Nothing.
		While nExpDateIndex < oChainSortedByDateCalls.Count() AndAlso (oChainSortedByDateCalls.Keys(nExpDateIndex) - Now.Date).Days <= nOffsetToCurrentExpDate
			nExpDateIndex = nExpDateIndex + 1
		End While

		' nMonthIncrement counts further expiry groups past the first one beyond the offset. With
		' 4 groups and index 1, an increment of 2 selects group 3, while an increment of 3 runs
		' past the end and gives Nothing.
		If nExpDateIndex + nMonthIncrement >= oChainSortedByDateCalls.Count() Then
			Return Nothing
		End If

		' The put group is reversed on a copy because the grouped arrays are the cached
		' moSortedPutByDate entries. Reversing them in place would change every later lookup.
		If Me.mnSortField = IOptionable.enuSortingField.Default AndAlso bCall = False Then
			oChainSortedPuts = New IOptionContract(oChainSortedByDateCalls.Values(nExpDateIndex + nMonthIncrement).Length - 1) {}
			Array.Copy(oChainSortedByDateCalls.Values(nExpDateIndex + nMonthIncrement), oChainSortedPuts, oChainSortedPuts.Length)
			Array.Reverse(oChainSortedPuts)
		Else
			oChainSortedPuts = oChainSortedByDateCalls.Values(nExpDateIndex + nMonthIncrement)
		End If

		' nExpDateIndex is reused here as a strike position within the chosen group. Subtracting
		' the step moves toward lower positions, and a result outside the array gives Nothing.
		nExpDateIndex = Me.FindBaseContractIndex(oChainSortedPuts, bITM, fStockPrice, bAtMoney)
		If nExpDateIndex - nITMOTMInMoney < 0 OrElse _
			nExpDateIndex - nITMOTMInMoney > oChainSortedPuts.Length - 1 Then

			Return Nothing
		Else
			' The element is cast to COptionContract, so the grouped arrays must hold that type.
			' Going through GetOptionContract makes the returned object come from the live chain
			' in REAL_MODE, or from the historical chain in LAB_MODE and GAME_MODE.
			Dim oContract As COptionContract = oChainSortedPuts(nExpDateIndex - nITMOTMInMoney)
			Return Me.GetOptionContract(oContract.Contract.Symbol)
		End If

	End Function

	''' <summary>
	''' Sort is forced only when the call array is missing or empty, even when puts are requested,
	''' and it uses stock price 0, which matters only for the InTheMoney comparer. Each side's
	''' grouping is then cached until ClearChain, so later Sort calls do not change what is returned
	''' here.
	''' </summary>
	Public Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedChainGroupedByDate
		Dim sNativeStack As String = String.Empty
		Try
			' make sure the array is sorted by expiration date and striking price
			If Me.moSortedCall Is Nothing OrElse Me.moSortedCall.Length = 0 Then
				Me.Sort(0, Nothing, True)
			End If

			If bCall Then
				If Me.moSortedCallByDate Is Nothing Then
					Me.moSortedCallByDate = GetSortedChainGroupedByDate(Me.moSortedCall)
				End If
				Return Me.moSortedCallByDate

			Else
				If Me.moSortedPutByDate Is Nothing Then
					Me.moSortedPutByDate = GetSortedChainGroupedByDate(Me.moSortedPut)
				End If
				Return Me.moSortedPutByDate
			End If

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	''' <summary>
	''' Unlike the live version, the grouping is rebuilt on every call. With an empty historical
	''' side, SortHistorical leaves that array Nothing and the result is Nothing.
	''' </summary>
	Public Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedHistChainGroupedByDate
		Dim sNativeStack As String = String.Empty
		Try
			' make sure the array is sorted by expiration date and striking price
			If Me.moHistSortedCall Is Nothing OrElse Me.moHistSortedCall.Length = 0 Then
				Me.SortHistorical()
			End If

			If bCall Then
				Return GetSortedChainGroupedByDate(Me.moHistSortedCall)

			Else
				Return GetSortedChainGroupedByDate(Me.moHistSortedPut)

			End If
		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	Public Function GetOptionContract(ByVal sOptionContractSymbol As String) As IOptionContract Implements IOptionable.GetOptionContract
		Dim sNativeStack As String = String.Empty
		Try
			' The lookup source depends on the global mode: REAL_MODE searches only the live
			' chains, LAB_MODE and GAME_MODE only the historical ones, and any other mode returns
			' Nothing.
			If goGlobals.Mode = enuMode.REAL_MODE Then
				If Me.moCallChain.ContainsKey(sOptionContractSymbol) Then
					Return Me.moCallChain.Item(sOptionContractSymbol)
				ElseIf Me.moPutChain.ContainsKey(sOptionContractSymbol) Then
					Return Me.moPutChain.Item(sOptionContractSymbol)
				End If
			ElseIf goGlobals.Mode = enuMode.LAB_MODE OrElse goGlobals.Mode = enuMode.GAME_MODE Then
				Return GetHistOptionContract(sOptionContractSymbol)
			End If

			Return Nothing

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	Public Function GetHistOptionContract(ByVal sOptionContractSymbol As String) As IOptionContract Implements IOptionable.GetHistOptionContract
		Dim sNativeStack As String = String.Empty
		Try
			Dim oContract As IOptionContract

			oContract = Nothing

			' Every contract handed out here is marked as not from the real chain, whatever flag
			' it had when stored.
			If Me.moHistCallChain IsNot Nothing AndAlso Me.moHistCallChain.ContainsKey(sOptionContractSymbol) Then
				oContract = Me.moHistCallChain.Item(sOptionContractSymbol)
				oContract.Contract.IsFromRealChain = False
				Return oContract

			ElseIf Me.moHistPutChain IsNot Nothing AndAlso Me.moHistPutChain.ContainsKey(sOptionContractSymbol) Then
				oContract = Me.moHistPutChain.Item(sOptionContractSymbol)
				oContract.Contract.IsFromRealChain = False
				Return oContract

			End If

			' A symbol found in neither historical chain is parsed into a new contract, which is
			' also stored, so repeated lookups of that symbol return the stored object.
			oContract = BuildHistContractFromOptionSymbol(sOptionContractSymbol)

			Return oContract

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	''' <summary>
	''' sorts the call and put chains. This function will only sort if the chains are not already sorted
	''' </summary>
	Public Sub Sort(ByVal fStockPrice As Single, _
					ByVal oComparer As System.Collections.IComparer, _
					ByVal bForceSort As Boolean _
					) Implements IOptionable.Sort
		' With a caller comparer, the arrays are re-sorted only when that comparer differs from
		' moComparer or a resort is pending. Without one, GetComparer is used when a resort is
		' pending or bForceSort is set. fStockPrice matters only to the InTheMoney comparer.
		Dim sNativeStack As String = String.Empty
		Dim tRet As System.Collections.IComparer
		Dim nIdx As Integer
		Try
			' create the sorted chains for Calls and Puts which allows sorting by as many criteria as needed
			If Me.moSortedCall Is Nothing OrElse Me.moSortedCall.Length = 0 OrElse Me.moSortedCall.Length <> Me.moCallChain.Count Then
				' For an empty chain, ReDim with -1 gives a zero-length array, so this rebuild and
				' the resort flag recur on every call until contracts arrive.
				ReDim Me.moSortedCall(Me.moCallChain.Count - 1)
				nIdx = 0

				For Each tContract As IOptionContract In moCallChain.Values
					Me.moSortedCall(nIdx) = tContract
					nIdx = nIdx + 1
				Next
				mbResort = True
			End If

			If Me.moSortedPut Is Nothing OrElse Me.moSortedPut.Length = 0 OrElse Me.moSortedPut.Length <> Me.moPutChain.Count Then
				ReDim Me.moSortedPut(Me.moPutChain.Count - 1)
				nIdx = 0

				For Each tContract As IOptionContract In moPutChain.Values
					Me.moSortedPut(nIdx) = tContract
					nIdx = nIdx + 1
				Next
				mbResort = True
			End If

			' A caller comparer is applied when it differs from the last one used or the arrays
			' were just rebuilt. Applying it clears any pending resort.
			If oComparer IsNot Nothing Then
				If mbResort OrElse Not oComparer.Equals(moComparer) Then
					Array.Sort(Me.moSortedCall, oComparer)
					Array.Sort(Me.moSortedPut, oComparer)
					moComparer = oComparer
					mbResort = False
				End If
			ElseIf mbResort OrElse bForceSort Then
				' GetComparer returns Nothing for sort fields other than Default and InTheMoney.
				' Then the arrays keep the chain's symbol order and mbResort stays set.
				tRet = GetComparer(fStockPrice)
				If tRet IsNot Nothing Then
					Array.Sort(Me.moSortedCall, tRet)
					Array.Sort(Me.moSortedPut, tRet)
					mbResort = False
				End If
			End If

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' sorts arrays holding historical chains (based on expiration date and strike price)
	''' </summary>
	Public Sub SortHistorical() Implements IOptionable.SortHistorical
		Dim sNativeStack As String = String.Empty
		Try
			Dim nIdx As Integer
			Dim bRebuiltArray As Boolean
			Dim oHistContract As IOptionContract
			Dim oComparer As System.Collections.IComparer

			' Sorting happens only after a rebuild, which is triggered by a count change. An
			' unchanged count leaves the arrays in their existing order.
			bRebuiltArray = False

			' create the sorted chains for Calls and Puts which allows sorting by as many criteria as needed
			If Me.moHistCallChain IsNot Nothing AndAlso moHistCallChain.Count > 0 Then
				If Me.moHistSortedCall Is Nothing OrElse Me.moHistSortedCall.Length = 0 OrElse Me.moHistSortedCall.Length <> Me.moHistCallChain.Count Then
					ReDim Me.moHistSortedCall(Me.moHistCallChain.Count - 1)
					nIdx = 0

					For Each oHistContract In moHistCallChain.Values
						Me.moHistSortedCall(nIdx) = oHistContract
						nIdx = nIdx + 1
					Next

					bRebuiltArray = True
				End If
			End If

			If Me.moHistPutChain IsNot Nothing AndAlso Me.moHistPutChain.Count > 0 Then
				If Me.moHistSortedPut Is Nothing OrElse Me.moHistSortedPut.Length = 0 OrElse Me.moHistSortedPut.Length <> Me.moHistPutChain.Count Then
					ReDim Me.moHistSortedPut(Me.moHistPutChain.Count - 1)
					nIdx = 0

					For Each oHistContract In moHistPutChain.Values
						Me.moHistSortedPut(nIdx) = oHistContract
						nIdx = nIdx + 1
					Next
					bRebuiltArray = True
				End If
			End If

			If bRebuiltArray Then
				oComparer = New COptionContractDateStrikeComparer()
				If oComparer IsNot Nothing Then
					If moHistSortedCall IsNot Nothing Then Array.Sort(moHistSortedCall, oComparer)
					If moHistSortedPut IsNot Nothing Then Array.Sort(moHistSortedPut, oComparer)
				End If
			End If
		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	' returns a valid sorting comparer for the active sort field
	Private Function GetComparer(ByVal fStock As Single) As IComparer
		' Each call creates a new comparer, so the Equals test in Sort against moComparer only
		' ever matches comparers that callers pass in.
		Select Case Me.mnSortField
			Case IOptionable.enuSortingField.Default
				Return New COptionContractDateStrikeComparer()
			Case IOptionable.enuSortingField.InTheMoney
				Return New COptionContractITMComparer(fStock)
			Case Else
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' Returns the avarage implied volatility for a given date.
	''' </summary>
	Public Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single Implements IOptionable.ImpliedVolatilityUnderlier
		Dim sNativeStack As String = String.Empty
		Try
			Dim nIndex As Integer

			' Example with records for days 2, 3 and 5: searching day 4 returns the complement of
			' insertion point 2, which the next line turns into 1, the day 3 record. A date before
			' day 2 gives -1 and a result of 0.
			nIndex = Array.BinarySearch(Me.matHistory, dOnDate)

			If nIndex < 0 Then
				nIndex = (Not nIndex) - 1
				If nIndex < 0 Then
					Return 0
				End If
			End If

			' The result is the mean of the IVC parameter from the call set and from the put set
			' of that one record.
			Return (Me.matHistory(nIndex).tParamsCalls.IVC + Me.matHistory(nIndex).tParamsPuts.IVC) / 2.0F

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	''' <summary>
	''' Returns the implied volatility for a given date and option series
	''' </summary>
	''' <param name="dOnDate">the date where we need the implied volatility value</param>
	''' <param name="bCall">true if the option series is of type 'call' otherwise false</param>
	''' <param name="dExpirationDate">the expiration date of the option series</param>
	Public Function ImpliedVolatility(ByVal dOnDate As Date, _
		 ByVal bCall As Boolean, _
		 ByVal fStrikePrice As Single, _
		 ByVal dExpirationDate As Date, _
		 ByVal fStockPrice As Single _
		 ) As Single Implements IOptionable.ImpliedVolatility
		Dim sNativeStack As String = String.Empty
		Dim nNumDaysToExp As Integer
		Dim nIndex As Integer

		Try
			If Me.mnNumRecords = 0 Then
				Return 0
			End If

			' Days to expiry come from CInt on TotalDays without stripping the time of day, so
			' fractional days are rounded. OptionPrice and GetOptionStats truncate both dates
			' first. A date on or after expiration gives 0.
			nNumDaysToExp = CInt(dExpirationDate.Subtract(dOnDate).TotalDays)

			If nNumDaysToExp <= 0 Then Return 0

			' As in the other lookups, the latest record on or before dOnDate is used.
			nIndex = Array.BinarySearch(Me.matHistory, dOnDate)

			If nIndex < 0 Then
				nIndex = (Not nIndex) - 1
				If nIndex < 0 Then
					Return 0
				End If
			End If

			Return Me.ImpliedVolatility(bCall, _
				 fStrikePrice, _
				 nNumDaysToExp, _
				 fStockPrice, _
				 Me.matHistory(nIndex))

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	Public Function OptionPrice(ByVal dOnDate As Date, _
			 ByVal bCall As Boolean, _
			 ByVal fStrikePrice As Single, _
			 ByVal dExpirationDate As Date, _
			 ByVal fStockPrice As Single _
			 ) As Single Implements IOptionable.OptionPrice
		Dim sNativeStack As String = String.Empty
		Dim nNumDaysToExp As Integer
		Dim nIndex As Integer
		Dim fIV As Single
		Dim fPrice As Single

		Try
			' Truncating to whole dates makes the day count exact: an expiration three calendar
			' days after dOnDate gives 3, whatever the times of day.
			dExpirationDate = dExpirationDate.Date
			dOnDate = dOnDate.Date

			nNumDaysToExp = CInt(dExpirationDate.Subtract(dOnDate).TotalDays)

			If nNumDaysToExp <= 0 Then Return 0

			nIndex = Array.BinarySearch(Me.matHistory, dOnDate)

			If nIndex < 0 Then
				nIndex = (Not nIndex) - 1
				If nIndex < 0 Then
					Return 0
				End If
			End If

			fIV = Me.ImpliedVolatility(bCall, _
				 fStrikePrice, _
				 nNumDaysToExp, _
				 fStockPrice, _
				 Me.matHistory(nIndex))

			' A zero volatility is treated as no data, and a failed CalculateOptionValue also
			' gives 0, so 0 means no price could be produced.
			If fIV = 0 Then Return 0

			If Not CalculateOptionValue(bCall, _
					fStockPrice, _
					fStrikePrice, _
					Me.matHistory(nIndex).fInterestRate, _
					fIV, _
					nNumDaysToExp, _
					fPrice) Then Return 0

			Return fPrice

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	''' <summary>
	''' Passes either the call or the put parameter set of the record, chosen by bCall, to
	''' modOptionsUtils.ImpliedVolatility together with strike, days to expiry and stock price.
	''' </summary>
	Private Function ImpliedVolatility(ByVal bCall As Boolean, _
	   ByVal fStrikePrice As Single, _
	   ByVal nNumDaysToExp As Integer, _
	   ByVal fStockPrice As Single, _
	   ByVal tRec As TypeOptionableHistoryRecord _
	   ) As Single
		If bCall Then
			Return VTUtility70.modOptionsUtils.ImpliedVolatility(bCall, _
				 fStrikePrice, _
				 nNumDaysToExp, _
				 fStockPrice, _
				 tRec.tParamsCalls.IVA, _
				 tRec.tParamsCalls.IVB, _
				 tRec.tParamsCalls.IVC, _
				 tRec.tParamsCalls.IVD, _
				 tRec.tParamsCalls.IVE, _
				 tRec.tParamsCalls.IVAvg)
		Else
			Return VTUtility70.modOptionsUtils.ImpliedVolatility(bCall, _
				 fStrikePrice, _
				 nNumDaysToExp, _
				 fStockPrice, _
				 tRec.tParamsPuts.IVA, _
				 tRec.tParamsPuts.IVB, _
				 tRec.tParamsPuts.IVC, _
				 tRec.tParamsPuts.IVD, _
				 tRec.tParamsPuts.IVE, _
				 tRec.tParamsPuts.IVAvg)
		End If
	End Function

	''' <summary>
	''' This function looks into the history table to return the best info based on the parameters passed
	''' </summary>
	''' <param name="dForDate">Date for the stat to be calculated</param>
	''' <param name="bCall">true for calls, false for puts</param>
	''' <returns>Since the table contains a different row for each day, these values represents the interest rate and IV for the day selected</returns>
	Private Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean Implements IOptionable.GetOptionStats
		' Uses the same record selection as OptionPrice. The ByRef outputs are written only when
		' True is returned; after False they keep whatever values the caller had.
		Dim nNumDaysToExp As Integer
		Dim nIndex As Integer

		If Me.mnNumRecords = 0 Then
			Return False
		End If

		dExpirationDate = dExpirationDate.Date
		dForDate = dForDate.Date

		nNumDaysToExp = CInt(dExpirationDate.Subtract(dForDate).TotalDays)

		If nNumDaysToExp <= 0 Then Return False

		nIndex = Array.BinarySearch(Me.matHistory, dForDate)

		If nIndex < 0 Then
			nIndex = (Not nIndex) - 1
			If nIndex < 0 Then
				Return False
			End If
		End If

		fInterestRate = Me.matHistory(nIndex).fInterestRate
		fImpliedVolatility = Me.ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, Me.matHistory(nIndex))

		Return True

	End Function

	''' <summary>
	''' ClearHistChain empties the historical chain and its sorted arrays. Each IOption of both maps
	''' is then wrapped in a new COptionContract. The map keys are not used, and AddHistContract
	''' routes each contract by its own Call flag rather than by which map it came from. A symbol
	''' seen twice keeps its first wrapper.
	''' </summary>
	Public Sub LoadHistChain(ByVal oHistCall As SortedList(Of Date, IOption()), _
						 ByVal oHistPut As SortedList(Of Date, IOption())) Implements IOptionable.LoadHistChain
		Dim sNativeStack As String = String.Empty
		Try
			Dim nIdx As Integer
			Dim oContract As IOptionContract
			Dim oOptions() As IOption

			' clear the historical chain
			ClearHistChain()

			' add the calls
			For Each oOptions In oHistCall.Values
				For nIdx = 0 To oOptions.Length - 1
					oContract = New COptionContract()
					oContract.Contract = oOptions(nIdx)
					AddHistContract(oContract)
				Next
			Next

			' add the puts
			For Each oOptions In oHistPut.Values
				For nIdx = 0 To oOptions.Length - 1
					oContract = New COptionContract()
					oContract.Contract = oOptions(nIdx)
					AddHistContract(oContract)
				Next
			Next

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public ReadOnly Property Symbol() As String Implements IOptionable.Symbol
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Symbol = _
					 msSymbol

			Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

			End Try
		End Get
	End Property

	Public Property Updated() As Date Implements IOptionable.Updated
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Updated = mdUpdated

			Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

			End Try
		End Get
		Set(ByVal Value As Date)
			mdUpdated = Value
		End Set
	End Property

	''' <summary>
	''' This method clears the chain
	''' </summary>
	''' <remarks>it restores the object status as at the build stage</remarks>
	Public Sub ClearChain() Implements IOptionable.ClearChain
		' Also drops the derived arrays and the contract cache. It leaves the history records, the
		' historical chain, the sort field and moComparer as they are.
		Dim sNativeStack As String = String.Empty
		Try
			moCallChain.Clear()
			moPutChain.Clear()
			Me.moSortedCall = Nothing 'so it gets rebuilt when necessary
			Me.moSortedPut = Nothing  'so it gets rebuilt when necessary

			Me.moSortedCallByDate = Nothing
			Me.moSortedPutByDate = Nothing

			Me.mcolContracts = Nothing

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Sub ClearHistChain() Implements IOptionable.ClearHistChain
		Dim sNativeStack As String = String.Empty
		Try
			' The live chain and its grouped caches are left in place.
			Me.moHistCallChain.Clear()
			Me.moHistPutChain.Clear()

			Me.moHistSortedCall = Nothing
			Me.moHistSortedPut = Nothing

			Me.mcolContracts = Nothing

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Sub AddContract(ByVal oContract As IOptionContract) Implements IOptionable.AddContract
		Dim sNativeStack As String = String.Empty
		Try
			' Routed by the Call flag. A duplicate symbol throws in SortedList.Add and reaches the
			' Catch filter. The sorted arrays are rebuilt by Sort once the count differs, but the
			' grouped caches and mcolContracts are not touched here.
			If oContract.Contract.Call Then
				moCallChain.Add(oContract.Contract.Symbol, oContract)

			Else
				moPutChain.Add(oContract.Contract.Symbol, oContract)

			End If

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Function IsValidOption(ByVal oOption As IOption) As Boolean Implements IOptionable.IsValidOption
		Dim sNativeStack As String = String.Empty
		Try
			Dim sUnderlyier As String
			Dim sParsedSymbol As String
			Dim bCall As Boolean
			Dim fStrike As Single
			Dim dExpirationDate As Date

			' An option is accepted only if it has not expired, its symbol parses, the parsed
			' underlyer matches this object's symbol after FixUnderlyingSymbol (case ignored), and
			' its expiration falls on the date MakeMonthThirdSaturday gives for it.
			sUnderlyier = FixUnderlyingSymbol(Me.msSymbol)

			' The local clock is used when goGlobals is Nothing, otherwise goGlobals.OT_Now. Both
			' comparisons include the time of day.
			If goGlobals Is Nothing Then
				If oOption.ExpirationDate < Now Then
					Return False
				End If
			Else
				If oOption.ExpirationDate < goGlobals.OT_Now() Then
					Return False
				End If
			End If

			If Not ParseOptionSymbol(oOption.Symbol, bCall, sParsedSymbol, dExpirationDate, fStrike) Then Return False

			If String.Compare(sUnderlyier, sParsedSymbol, True) <> 0 Then Return False

			' The expiration parsed from the symbol is discarded; the check uses the option's own
			' ExpirationDate.
			dExpirationDate = oOption.ExpirationDate
			If dExpirationDate.Date <> MakeMonthThirdSaturday(oOption.ExpirationDate).Date Then Return False

			Return True
		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	' add contract to the historical data chain 
	Public Sub AddHistContract(ByVal oContract As IOptionContract) Implements IOptionable.AddHistContract
		Dim sNativeStack As String = String.Empty
		Try
			' The flag is set even when the symbol is already stored and this object is not kept.
			oContract.Contract.IsFromRealChain = False

			If oContract.Contract.Call Then
				If Not moHistCallChain.ContainsKey(oContract.Contract.Symbol) Then
					moHistCallChain.Add(oContract.Contract.Symbol, oContract)
				End If

			Else
				If Not moHistPutChain.ContainsKey(oContract.Contract.Symbol) Then
					moHistPutChain.Add(oContract.Contract.Symbol, oContract)
				End If
			End If
		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Function TryGetContract(ByVal sSymbol As String, ByRef oContract As IOptionContract) As Boolean Implements IOptionable.TryGetContract
		Dim sNativeStack As String = String.Empty
		Try
			' Searches only the live chains, calls first, whatever the global mode, unlike
			' GetOptionContract.
			If Not moCallChain.TryGetValue(sSymbol, oContract) Then
				Return moPutChain.TryGetValue(sSymbol, oContract)
			End If

			Return True

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

#End Region

	' ==================================================================================
#Region " Public interface "

	Public Sub BeginAddHistory() Implements IOptionable.BeginAddHistory
		Dim sNativeStack As String = String.Empty
		Try
			Me.mnNumRecords = 0
			' Discards any earlier history and allocates 101 slots, indices 0 to 100.
			Me.matHistory = New TypeOptionableHistoryRecord(100) {}
		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Sub AddHistoryRecord(ByVal tRecord As TypeOptionableHistoryRecord) Implements IOptionable.AddHistoryRecord
		Dim sNativeStack As String = String.Empty
		Try
			' Grows by 100 slots when full: at 101 records the array is resized to 202 slots.
			' BeginAddHistory must run first, or matHistory is Nothing. Records must arrive in
			' ascending date order, since the lookups binary search without sorting.
			If mnNumRecords >= Me.matHistory.Length Then
				ReDim Preserve Me.matHistory(mnNumRecords + 100)
			End If

			Me.matHistory(Me.mnNumRecords) = tRecord
			Me.mnNumRecords = Me.mnNumRecords + 1

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Sub EndAddHistory() Implements IOptionable.EndAddHistory
		Dim sNativeStack As String = String.Empty
		Try
			' Trims the array to exactly mnNumRecords elements so BinarySearch sees no empty
			' slots. With zero records the result is a zero-length array.
			ReDim Preserve Me.matHistory(Me.mnNumRecords - 1)

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Returns True if the option contains actual option contracts
	''' </summary>
	Public ReadOnly Property HasChain() As Boolean Implements IOptionable.HasChain
		Get
			Dim sNativeStack As String = String.Empty
			Try
				' Both sides must be non-empty, so a chain with only calls or only puts counts as
				' no chain.
				Return Me.moPutChain.Count > 0 AndAlso Me.moCallChain.Count > 0

			Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

			End Try
		End Get
	End Property

	''' <summary>
	''' given a sorted chain of options it finds the best at the money contracts. If no At the Money contract is found, it will return a negative number
	''' </summary>
	''' <param name="oChain">Array of COption objects. The chain MUST be sorted</param>
	''' <returns>a value negative if no at the money contract is found. 0 based array index where the at the money contract has been found</returns>
	Private Function FindBaseContractIndex(ByVal oChain() As IOptionContract, ByVal bITM As Boolean, ByVal fStockPrice As Single, ByRef bAtMoney As Boolean) As Integer
		Dim nIndex As Integer

		' depending on bITM and call/put attribute, the at the money contract may be anywhere on the chain
		' if we do not find it at the very beginning of the index, it means it may be missing from the live chain
		' in this case we consider that strike price differences between subsequent chain items

		FindBaseContractIndex = -1

		bAtMoney = False

		' Example with calls at strikes 40, 45, 50 and stock price 47: out of the money gives 2,
		' in the money gives 1, and price 45 gives 1 with bAtMoney True. With puts reversed to 50,
		' 45, 40, out of the money gives 1 and in the money gives 0. The result is -1 when no
		' strike crosses the price, or when an in-the-money crossing happens at index 0.
		For nIndex = 0 To oChain.Length - 1
			With oChain(nIndex)
				If .Contract.StrikePrice = fStockPrice Then
					bAtMoney = True
					Return nIndex
				End If

				If bITM Then
					If .Contract.Call AndAlso fStockPrice - .Contract.StrikePrice < 0 Then
						Return nIndex - 1
					ElseIf Not .Contract.Call AndAlso fStockPrice - .Contract.StrikePrice > 0 Then
						Return nIndex - 1
					End If
				Else
					If .Contract.Call AndAlso fStockPrice - .Contract.StrikePrice < 0 Then
						Return nIndex

					ElseIf Not .Contract.Call AndAlso fStockPrice - .Contract.StrikePrice > 0 Then
						Return nIndex
					End If
				End If
			End With
		Next
	End Function

	''' <summary>
	''' Each expiry group keeps the input order, so strikes are ordered only if the input was.
	''' Groups are keyed by the full DateTime, so the same day with different times makes separate
	''' groups. Nothing or empty input gives Nothing.
	''' </summary>
	Private Function GetSortedChainGroupedByDate(ByVal oChain() As IOptionContract) As SortedList(Of Date, IOptionContract())
		Dim oListByDate As SortedList(Of Date, ArrayList)
		Dim oListOrderedByStrike As ArrayList

		Dim nIdx As Integer

		Dim oByDateRet As SortedList(Of Date, IOptionContract())

		oListByDate = New SortedList(Of Date, ArrayList)()
		oByDateRet = New SortedList(Of Date, IOptionContract())

		If oChain Is Nothing OrElse oChain.Length = 0 Then
			Return Nothing
		End If

		' Dispatch contracts into ArrayLists by Expiration Date.
		For nIdx = 0 To oChain.Length - 1
			If oListByDate.ContainsKey(oChain(nIdx).Contract.ExpirationDate) Then
				oListOrderedByStrike = oListByDate.Item(oChain(nIdx).Contract.ExpirationDate)
				oListOrderedByStrike.Add(oChain(nIdx))

			Else
				oListOrderedByStrike = New ArrayList()
				oListOrderedByStrike.Add(oChain(nIdx))
				oListByDate.Add(oChain(nIdx).Contract.ExpirationDate, oListOrderedByStrike)
			End If
		Next

		' From the list, we create our array by date.
		If oListByDate.Count = 0 Then
			Return Nothing
		End If

		For nIdx = 0 To oListByDate.Count - 1
			Dim oSortedContract() As IOptionContract
			' ArrayList.ToArray with a type builds an array of IOptionContract, which is then
			' assigned to the typed variable.
			oSortedContract = oListByDate.Values(nIdx).ToArray(GetType(IOptionContract))
			oByDateRet.Add(oListByDate.Keys(nIdx), oSortedContract)
		Next

		Return oByDateRet

	End Function

	Public Sub Load(ByVal sFile As String) Implements IOptionable.Load
		Dim sNativeStack As String = String.Empty
		Try
			Dim oContract As COptionContract
			Dim oContracts As XmlNodeList
			Dim oDoc As XmlDocument
			Dim oNode As XmlNode
			Dim oNodeChild As XmlNode

			oDoc = New XmlDocument()
			' With no resolver, loading does not fetch external entities or DTDs referenced by the
			' file.
			oDoc.XmlResolver = Nothing

			Try
				' The live chains are cleared before the file is checked, so a missing or empty
				' file leaves them empty. The sorted arrays and caches are not reset here.
				Me.moPutChain.Clear()
				Me.moCallChain.Clear()

				If Not File.Exists(sFile) Then Exit Sub

				oDoc.Load(sFile)

				If oDoc.InnerXml.Length = 0 Then Exit Sub

				oNode = oDoc.SelectSingleNode("/Info")
				' The file's Symbol attribute replaces the symbol given to the constructor, and
				' IsValidOption then checks contracts against it.
				Me.msSymbol = GetXMLValue(oNode, "@Symbol")

				' calls
				oContracts = oDoc.SelectNodes("/Info/Calls/Contract")

				For Each oNodeChild In oContracts

					oContract = New COptionContract()
					' A contract whose Load returns False, or which IsValidOption rejects, is
					' skipped without logging.
					If oContract.Load(oNodeChild, Me.msSymbol) Then
						If Me.IsValidOption(oContract.Contract) Then
							Me.moCallChain.Add(oContract.Contract.Symbol, oContract)
						End If
					End If
				Next

				oContracts = oDoc.SelectNodes("/Info/Puts/Contract")

				' puts
				For Each oNodeChild In oContracts

					oContract = New COptionContract()
					If oContract.Load(oNodeChild, Me.msSymbol) Then
						If Me.IsValidOption(oContract.Contract) Then
							Me.moPutChain.Add(oContract.Contract.Symbol, oContract)
						End If
					End If
				Next

			Catch oEx As Exception
				' Any error here, including a duplicate symbol in SortedList.Add, is logged and
				' ends the load, keeping the contracts added so far.
				LogError(oEx, Err.Number, Err.Description, True)
			End Try

		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Sub Save(ByVal sFile As String) Implements IOptionable.Save
		Dim sNativeStack As String = String.Empty
		Try
			Const kRootName As String = "Info"
			Dim sFileTemp As String

			Dim oContract As IOptionContract
			Dim oContractTemp As COptionContract
			Dim oDoc As XmlTextWriter

			' The temporary path is sFile with "tmp" appended. A leftover from an interrupted save
			' is deleted before writing.
			sFileTemp = String.Concat(sFile, "tmp")

			' With no file and no chain nothing is written. With an existing file and no chain,
			' the file is replaced by one with empty Calls and Puts elements.
			If Not File.Exists(sFile) AndAlso Not Me.HasChain Then
				Exit Sub
			End If

			' in case we had a crash
			If File.Exists(sFileTemp) Then File.Delete(sFileTemp)

			oDoc = New XmlTextWriter(sFileTemp, Encoding.UTF8)

			Try

				With oDoc
					.WriteStartDocument()
					XMLNewLine(oDoc, 0)
					.WriteStartElement(kRootName)
					.WriteAttributeString("Symbol", msSymbol)

					XMLNewLine(oDoc, 1)
					.WriteStartElement("Calls")
					For Each oContract In moCallChain.Values
						' The assignment needs every live contract to be a COptionContract,
						' because only that type's Save writes the XML.
						oContractTemp = oContract
						oContractTemp.Save(oDoc)
					Next
					XMLNewLine(oDoc, 1)
					.WriteEndElement()
					XMLNewLine(oDoc, 1)
					XMLNewLine(oDoc, 1)

					.WriteStartElement("Puts")
					For Each oContract In moPutChain.Values
						oContractTemp = oContract
						oContractTemp.Save(oDoc)
					Next
					XMLNewLine(oDoc, 1)
					.WriteEndElement()
					XMLNewLine(oDoc, 0)
					.WriteEndElement()
					.WriteEndDocument()
				End With

				' The original is deleted and the writer closed before Rename, so the temporary
				' file is complete and released. Setting oDoc to Nothing keeps the Finally block
				' from closing it twice.
				If File.Exists(sFile) Then File.Delete(sFile)
				oDoc.Close()
				oDoc = Nothing
				Rename(sFileTemp, sFile)

			Catch oEx As Exception
				LogError(oEx, Err.Number, Err.Description, True)

			Finally
				' After an error the writer is closed here. The temporary file stays, and the
				' original stays unless the failure came after its deletion.
				If oDoc IsNot Nothing Then oDoc.Close()

			End Try
		Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Removes from the first part of the passed string eventual '$' characters or '.' characters. '.' characters will be replaced with emtpy strings
	''' </summary>
	''' <returns>A String</returns>
	Private Function FixUnderlyingSymbol(ByVal sSymbol As String) As String
		' Only one leading "$" is removed, but every "." is removed: "$AB.C" becomes "ABC".
		' sSymbol must not be Nothing.
		Dim sRet As String
		If sSymbol.StartsWith("$") Then
			sRet = sSymbol.Substring(1)
		Else
			sRet = sSymbol
		End If
		If sRet.Contains(".") Then
			sRet = sRet.Replace(".", "")
		End If
		Return sRet
	End Function

#End Region

End Class
