' Keeps one shared real-time data object per symbol key and passes its callbacks on to subscribers
' that asked for that symbol. Subscribers register by Name through AddNotify or AddNotifyTicks.
' After that, Notify or NotifyTicks attaches symbol keys to them and obtains the data object from
' the signal watch; a call for a name that was never registered does nothing. The NotifyBars,
' NotifyChange, NotifyTick and NotifyTrades callbacks arrive with the data object and are
' forwarded only to subscribers whose key list holds that object's key. When a key is dropped or a
' subscriber is removed, KeepDataObjectAlive releases the data object once no subscriber of either
' kind still lists the key.
Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <exclude />
Public Class CDataManager
	Implements VTBase70.IDataManager, IOTDataNotify, VTBase70.IOTDataNotifyTicks

	''' <summary>
	''' Data objects held by this manager, keyed by the Key string. Each entry is one reference from
	''' GetDataReferenceEx that must be given back with FreeDataReferenceEx when it is removed or on
	''' dispose.
	''' </summary>
	Private mcolDataObjects As New SortedList
	''' <summary>
	''' Bar/tick subscribers keyed by their Name, each wrapped in a CNotifyTick that records the
	''' symbol keys it listens to.
	''' </summary>
	Private mcolNotifeesTick As New SortedList
	''' <summary>
	''' Trade-list subscribers keyed by their Name, each wrapped in a CNotifyTicks.
	''' </summary>
	Private mcolNotifeesTicks As New SortedList

	''' <summary>
	''' Supplies data references and symbol records. Me is passed twice when a reference is taken,
	''' so this object receives both IOTDataNotify and IOTDataNotifyTicks callbacks.
	''' </summary>
	Private moSignalWatch As IOTSignalWatch
	''' <summary>
	''' Used only by ResolveSymbol, which returns False when this is Nothing.
	''' </summary>
	Private moDataManager As VTBase70.IOTDPMgr

	Friend Sub New(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPManager As IOTDPMgr)
		MyBase.new()
		moSignalWatch = oSignalWatch
		moDataManager = oDPManager
	End Sub

	''' <summary>
	''' Gives every held data reference back to the signal watch before the collections are set to
	''' Nothing. After this runs, any member that touches a collection fails with a null reference.
	''' </summary>
	Private Sub Disposer() Implements IDisposable.Dispose
		Dim oData As IOTRTData
		Dim oNotify As CNotifyTick
		Dim oNotifyTicks As CNotifyTicks

		For Each oData In mcolDataObjects.Values
			moSignalWatch.FreeDataReferenceEx(oData, Me, Me)
			oData = Nothing
		Next oData

		For Each oNotify In mcolNotifeesTick.Values
			oNotify.Dispose()
			oNotify = Nothing
		Next

		For Each oNotifyTicks In mcolNotifeesTicks.Values
			oNotifyTicks.Dispose()
			oNotifyTicks = Nothing
		Next

		mcolDataObjects = Nothing
		mcolNotifeesTick = Nothing
		mcolNotifeesTicks = Nothing
		moSignalWatch = Nothing
		moDataManager = Nothing

		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Registration is by Name only. A second subscriber with the same Name is ignored, and the
	''' first subscriber's wrapper stays in place.
	''' </summary>
	Private Sub AddNotify(ByVal oDataNotify As IOTDataNotify) Implements VTBase70.IDataManager.AddNotify
		If Not (mcolNotifeesTick.Contains(oDataNotify.Name)) Then
			Dim oNotifyTick As New CNotifyTick(oDataNotify)
			mcolNotifeesTick.Add(oDataNotify.Name, oNotifyTick)
		End If
	End Sub

	Private Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks) Implements VTBase70.IDataManager.AddNotifyTicks
		If Not (mcolNotifeesTicks.Contains(oDataNotify.Name)) Then
			Dim oNotifyTicks As New CNotifyTicks(oDataNotify)
			mcolNotifeesTicks.Add(oDataNotify.Name, oNotifyTicks)
		End If
	End Sub

	''' <summary>
	''' The key list is cloned before Dispose, because Dispose sets the wrapper's list to Nothing.
	''' The wrapper is removed from the collection before the keys are checked. Otherwise
	''' KeepDataObjectAlive would call Contains on a wrapper whose list is Nothing.
	''' </summary>
	Private Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify) Implements VTBase70.IDataManager.RemoveNotify
		Dim colList As ArrayList
		Dim oNotifyTick As CNotifyTick
		Dim sKey As String

		If oDataNotify Is Nothing Then Exit Sub
		If oDataNotify.Name Is Nothing Then Exit Sub
		If (mcolNotifeesTick.Contains(oDataNotify.Name)) Then
			oNotifyTick = mcolNotifeesTick.Item(oDataNotify.Name)
			colList = CType(oNotifyTick.Keys.Clone, ArrayList)
			oNotifyTick.Dispose()
			oNotifyTick = Nothing

			mcolNotifeesTick.Remove(oDataNotify.Name)

			' Each former key is released only if no remaining subscriber still lists it.
			For Each sKey In colList
				KeepDataObjectAlive(sKey)
			Next sKey
		End If
	End Sub

	''' <summary>
	''' Same sequence as RemoveNotify: clone the keys, dispose, remove, then check each key. Here
	''' there are no early exits for a Nothing subscriber or Name.
	''' </summary>
	Private Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks) Implements VTBase70.IDataManager.RemoveNotifyTicks
		Dim colList As ArrayList
		Dim oNotifyTicks As CNotifyTicks
		Dim sKey As String

		If (mcolNotifeesTicks.Contains(oDataNotify.Name)) Then
			oNotifyTicks = mcolNotifeesTicks.Item(oDataNotify.Name)
			colList = CType(oNotifyTicks.Keys.Clone, ArrayList)
			oNotifyTicks.Dispose()
			oNotifyTicks = Nothing

			mcolNotifeesTicks.Remove(oDataNotify.Name)

			For Each sKey In colList
				KeepDataObjectAlive(sKey)
			Next sKey
		End If
	End Sub

	''' <summary>
	''' Adds the key to the subscriber's list (a repeated key is ignored) and makes sure the data
	''' object is held. For example, ("ABC","US","NYSE",type) gives the key "ABC-US-NYSE-" followed
	''' by the enum member's name.
	''' </summary>
	Private Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal oDataNotify As IOTDataNotify) Implements VTBase70.IDataManager.Notify
		If (mcolNotifeesTick.Contains(oDataNotify.Name)) Then
			Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
			Dim oNotifyTick As CNotifyTick = mcolNotifeesTick.Item(oDataNotify.Name)
			oNotifyTick.Add(sKey)

			'Obtain a reference to the OpenTick Data Object...
			ObtainDataObject(sSymbol, sCountry, sExchange, nSymbolType)
		End If

	End Sub

	''' <summary>
	''' Trade-list version of Notify: it records the key in the CNotifyTicks wrapper and then
	''' obtains the data object.
	''' </summary>
	Private Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal oDataNotify As VTBase70.IOTDataNotifyTicks) Implements VTBase70.IDataManager.NotifyTicks
		If (mcolNotifeesTicks.Contains(oDataNotify.Name)) Then
			Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
			Dim oNotifyTicks As CNotifyTicks = mcolNotifeesTicks.Item(oDataNotify.Name)
			oNotifyTicks.Add(sKey)

			'Obtain a reference to the OpenTick Data Object...
			ObtainDataObject(sSymbol, sCountry, sExchange, nSymbolType)
		End If
	End Sub

	''' <summary>
	''' KeepDataObjectAlive runs even when the subscriber is not registered. So the data object is
	''' still released if no one else lists the key.
	''' </summary>
	Private Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal oDataNotify As VTBase70.IOTDataNotify) Implements VTBase70.IDataManager.UnNotify
		Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)

		'Remove the symbol from the notify client's list of intrested items...
		If (mcolNotifeesTick.Contains(oDataNotify.Name)) Then
			Dim oNotifyTick As CNotifyTick = mcolNotifeesTick.Item(oDataNotify.Name)
			oNotifyTick.Remove(sKey)
		End If

		KeepDataObjectAlive(sKey)
	End Sub

	Private Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal oDataNotify As VTBase70.IOTDataNotifyTicks) Implements VTBase70.IDataManager.UnNotifyTicks
		Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)

		'Remove the symbol from the notify client's list of intrested items...
		If (mcolNotifeesTicks.Contains(oDataNotify.Name)) Then
			Dim oNotifyTicks As CNotifyTicks = mcolNotifeesTicks.Item(oDataNotify.Name)
			oNotifyTicks.Remove(sKey)
		End If

		KeepDataObjectAlive(sKey)
	End Sub

	''' <summary>
	''' Checks only objects already held; it never asks the signal watch for one.
	''' </summary>
	Private Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As Boolean Implements VTBase70.IDataManager.ContainsDataObject
		Dim sKey As String

		sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)

		Return mcolDataObjects.ContainsKey(sKey)
	End Function

	''' <summary>
	''' Returns Nothing when no object is held for the key; it does not obtain one.
	''' </summary>
	Private Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As IOTRTData Implements VTBase70.IDataManager.GetDataObject
		Dim sKey As String
		Dim oData As IOTRTData

		sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
		If mcolDataObjects.ContainsKey(sKey) Then
			oData = CType(mcolDataObjects.Item(sKey), IOTRTData)
			Return oData
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Returns a data series for the symbol, taking the data object from the signal watch and
	''' caching it if it is not held yet. An entry cached here is listed by no subscriber, so a
	''' later UnNotify or subscriber removal for the same key releases it.
	''' </summary>
	Private Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As VTBase70.CNSDPBase Implements VTBase70.IDataManager.GetDP
		Dim sKey As String
		Dim oData As IOTRTData
		Dim oDP As VTBase70.CNSDPBase
		Dim oSym As INSSymbol

		sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
		If mcolDataObjects.ContainsKey(sKey) Then
			oData = CType(mcolDataObjects.Item(sKey), IOTRTData)
		Else
			oData = moSignalWatch.GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, Me, Me)
			If Not (oData Is Nothing) Then
				mcolDataObjects.Add(sKey, oData)
			End If
		End If

		If Not (oData Is Nothing) Then
			' OrElse short-circuits, so NumRec is read only when the daily series exists. History
			' is loaded when the requested series is missing, or when the daily 1-compression
			' series is missing or empty.
			If oData.DP(nPeriodicity, nCompression) Is Nothing OrElse
					oData.DP(VTBase70.enuPeriodicity.enuPeriodDaily, 1) Is Nothing OrElse
					oData.DP(VTBase70.enuPeriodicity.enuPeriodDaily, 1).NumRec = 0 Then
				' With neither a world nor a profile object loaded, no history load is tried and
				' Nothing is returned.
				If modUtilityMain.goWorld Is Nothing AndAlso modUtilityMain.goProfile Is Nothing Then
					Return Nothing
				End If

				' Basket indexes and future spreads are loaded with an empty path and source 0.
				' Every other type loads from the symbol record's "Path" and "source" fields.
				If nSymbolType = VTBase70.enuSymbolType.enuSymbolTypeBasketIndex OrElse nSymbolType = VTBase70.enuSymbolType.enuSymbolTypeFutureSpread Then
					oData.LoadData("", 0)
				Else
					oSym = moSignalWatch.GetSymbol(oData.Symbol, oData.Country)
					If Not (oSym Is Nothing) Then
						' When the record has no Path field, nothing is loaded, and the series
						' read below may still be Nothing.
						If oSym.FieldExists("Path", enuFieldType.enuFieldTypeString) Then
							oData.LoadData(oSym.GetString("Path"), oSym.GetLong("source"))
						End If
						oSym.Dispose()
						oSym = Nothing
					End If
				End If
			End If

			oDP = oData.DP(nPeriodicity, nCompression)
			Return oDP
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Reads only from an already held data object. If none is held, the result is 0 and dTimeStamp
	''' is left unchanged.
	''' </summary>
	Private Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nRTField As VTBase70.enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double Implements VTBase70.IDataManager.GetRTFieldValue
		Dim oRTData As IOTRTData
		Dim dFieldValue As Double

		oRTData = GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
		dFieldValue = GetRTFieldValueEx(oRTData, nRTField, bRealTime, dTimeStamp)

		Return dFieldValue
	End Function


	''' <summary>
	''' Returns 0 and leaves dTimeStamp unchanged when oRTData is Nothing. In the real-time branch,
	''' the value is the live statistic. The timestamp is the one-minute trade period's
	''' MakeTradeDate of the current time plus one minute.
	''' </summary>
	Private Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As VTBase70.enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double Implements VTBase70.IDataManager.GetRTFieldValueEx
		If Not (oRTData Is Nothing) Then
			If bRealTime = True Then
				GetRTFieldValueEx = oRTData.GetRTStatistic(nRTField)
				dTimeStamp = oRTData.TradePeriodPC(VTBase70.enuPeriodicity.enuPeriodMinutes, 1).MakeTradeDate(Now.AddMinutes(1))
			Else
				' The end-of-day value needs the daily series, so history is loaded from the
				' symbol record first if that series is missing.
				If oRTData.DP(VTBase70.enuPeriodicity.enuPeriodDaily, 1) Is Nothing Then
					Dim oSym As INSSymbol
					oSym = moSignalWatch.GetSymbol(oRTData.Symbol, oRTData.Country)
					If oSym IsNot Nothing AndAlso oSym.FieldExists("Path", enuFieldType.enuFieldTypeString) Then
						oRTData.LoadData(oSym.GetString("Path"), oSym.GetLong("source"))
					End If
					' The symbol record is disposed whether or not it had a Path field.
					If oSym IsNot Nothing Then
						oSym.Dispose()
					End If
					oSym = Nothing

				End If
				GetRTFieldValueEx = oRTData.GetEODSingle(nRTField, dTimeStamp)
			End If
		End If
	End Function


	''' <summary>
	''' Leaves all three outputs unchanged when the series is Nothing or empty, and in any mode not
	''' tested below. In real, profile and demo modes the last bar is used: with NumRec = 250,
	''' nEndRec = 249.
	''' </summary>
	Private Sub GetLastBarInfo(ByVal oDP As VTBase70.CNSDPBase, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double) Implements VTBase70.IDataManager.GetLastBarInfo
		Dim dMarketDate As Date

		If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
			Exit Sub
		End If

		' Or evaluates every comparison. The result is the same as OrElse because reading Mode has
		' no side effect here.
		If goGlobals.Mode = VTBase70.enuMode.REAL_MODE Or goGlobals.Mode = VTBase70.enuMode.EOD_PROFILE_MODE Or goGlobals.Mode = VTBase70.enuMode.INTRADAY_PROFILE_MODE Or goGlobals.Mode = VTBase70.enuMode.DEMO_MODE Then
			'Set the end record to the last bar...
			nEndRec = oDP.NumRec - 1
			dEndDate = oDP.Date(nEndRec)
			dLastClose = oDP.Close(nEndRec)
		ElseIf goGlobals.Mode = VTBase70.enuMode.LAB_MODE Then
			' In lab mode the bar is found by the simulated market date, not the last record.
			dMarketDate = goGlobals.LabMarketDate()
			nEndRec = oDP.FindRecordByDate(dMarketDate)
			' A negative index from FindRecordByDate is still written to nEndRec, but the date and
			' close keep their earlier values.
			If nEndRec >= 0 Then 'The market may have been open by this time (i.e. avoid non bar time...)
				dEndDate = oDP.Date(nEndRec)
				dLastClose = oDP.Close(nEndRec)
			End If
		ElseIf goGlobals.Mode = VTBase70.enuMode.GAME_MODE Then
			' Game mode works like lab mode but uses the game's market date.
			dMarketDate = goGlobals.GameMarketDate()
			nEndRec = oDP.FindRecordByDate(dMarketDate)
			If nEndRec >= 0 Then 'The market may have been open by this time (i.e. avoid non bar time...)
				dEndDate = oDP.Date(nEndRec)
				dLastClose = oDP.Close(nEndRec)
			End If

		End If
	End Sub

	''' <summary>
	''' Passes the symbol straight to the data-provider manager's resolver.
	''' </summary>
	Private Function ResolveSymbol(ByRef tSymbolToResolve As VTBase70.tSymbol, ByRef tRefSymbol As VTBase70.tSymbol, ByRef tSymbolResolved As VTBase70.tSymbol) As Boolean Implements VTBase70.IDataManager.ResolveSymbol
		If moDataManager Is Nothing Then Return False
		Return moDataManager.ResolveSymbol(tSymbolToResolve, tRefSymbol, tSymbolResolved)
	End Function

	''' <summary>
	''' Does nothing if the key is already held. If the signal watch returns Nothing, nothing is
	''' cached, and a later call tries again.
	''' </summary>
	Private Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) Implements VTBase70.IDataManager.ObtainDataObject
		Dim sKey As String
		Dim oData As IOTRTData

		sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
		If Not (mcolDataObjects.ContainsKey(sKey)) Then
			oData = moSignalWatch.GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, Me, Me)
			If Not (oData Is Nothing) Then
				mcolDataObjects.Add(sKey, oData)
			End If
		End If
	End Sub

	''' <summary>
	''' Releases the object at once, without checking whether any subscriber still lists the key.
	''' </summary>
	Private Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) Implements VTBase70.IDataManager.FreeDataObject
		Dim sKey As String
		Dim oData As IOTRTData

		sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
		If mcolDataObjects.ContainsKey(sKey) Then
			oData = CType(mcolDataObjects.Item(sKey), IOTRTData)
			moSignalWatch.FreeDataReferenceEx(oData, Me, Me)
			oData = Nothing
			mcolDataObjects.Remove(sKey)
		End If
	End Sub

	''' <summary>
	''' Name and Name1 return the same fixed string, so the same name is given for both callback
	''' interfaces.
	''' </summary>
	Public ReadOnly Property Name() As String Implements VTBase70.IOTDataNotify.Name
		Get
			Dim sCorrelationId As String = String.Empty
			Try
				Name = "BrokerageEngine.CDataManager"
			Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCorrelationId)
				VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCorrelationId, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' This manager always reports that it is not a chart.
	''' </summary>
	Private ReadOnly Property IsChart As Boolean Implements VTBase70.IOTDataNotify.IsChart
		Get
			IsChart = False
		End Get
	End Property


	''' <summary>
	''' Passes a bar update on to the subscribers that listed this symbol. Exceptions that
	''' FilterNativeException accepts are logged and swallowed. Any other exception propagates to
	''' the caller, because a When filter that returns False does not catch.
	''' </summary>
	Public Sub NotifyBars(ByVal oRTData As VTBase70.IOTRTData, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements VTBase70.IOTDataNotify.NotifyBars
		Dim sCorrelationId As String = String.Empty
		Dim oNotify As CNotifyTick
		Dim sKey As String

		Try
			'Key the Symbol that has been updated...
			sKey = Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)


			'Loop through the list of notifees informing the ones that need to know...
			For Each oNotify In mcolNotifeesTick.Values
				' Subscribers that did not ask for this symbol are skipped.
				If oNotify.Contains(sKey) Then
					oNotify.DataNotify.NotifyBars(oRTData, nPeriodicity, nCompression, nNumBars)
				End If
			Next

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCorrelationId)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
			"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCorrelationId, False)
		End Try
	End Sub

	''' <summary>
	''' Passes data-change messages on in the same way as NotifyBars.
	''' </summary>
	Public Sub NotifyChange(ByVal oRTData As VTBase70.IOTRTData, ByVal nMessage As VTBase70.enuDataChangedType, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) Implements VTBase70.IOTDataNotify.NotifyChange
		Dim sCorrelationId As String = String.Empty
		Dim oNotify As CNotifyTick
		Dim sKey As String

		Try
			'Key the Symbol that has been updated...
			sKey = Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)


			'Loop through the list of notifees informing the ones that need to know...
			For Each oNotify In mcolNotifeesTick.Values
				If oNotify.Contains(sKey) Then
					oNotify.DataNotify.NotifyChange(oRTData, nMessage, nPeriodicity, nCompression)
				End If
			Next

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCorrelationId)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
			"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCorrelationId, False)
		End Try
	End Sub

	''' <summary>
	''' Notifies everyone that a tick, bid, offer, or trade has changed.
	''' </summary>
	''' <param name="oRTData">The instance of the rt data object.</param>
	''' <param name="bTrade">True if a trade.</param>
	Public Sub NotifyTick(ByVal oRTData As VTBase70.IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements VTBase70.IOTDataNotify.NotifyTick
		Dim sCorrelationId As String = String.Empty
		Dim oNotify As CNotifyTick
		Dim sKey As String

		Try
			'Key the Symbol that has been updated...
			sKey = Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)


			'Loop through the list of notifees informing the ones that need to know...
			For Each oNotify In mcolNotifeesTick.Values
				If oNotify.Contains(sKey) Then
					oNotify.DataNotify.NotifyTick(oRTData, bTrade, bLastTick)
				End If
			Next

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCorrelationId)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
			"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCorrelationId, False)
		End Try
	End Sub

	Private ReadOnly Property Name1() As String Implements VTBase70.IOTDataNotifyTicks.Name
		Get
			Dim sCorrelationId As String = String.Empty
			Try
				Name1 = "BrokerageEngine.CDataManager"
			Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCorrelationId)
				VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCorrelationId, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' The tick and time arrays are passed ByRef to each subscriber in turn. A subscriber that
	''' reassigns them changes what the later subscribers receive.
	''' </summary>
	Public Sub NotifyTrades(ByVal oRTData As VTBase70.IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date) Implements VTBase70.IOTDataNotifyTicks.NotifyTrades
		Dim sCorrelationId As String = String.Empty
		Dim oNotify As CNotifyTicks
		Dim sKey As String

		Try
			'Key the Symbol that has been updated...
			sKey = Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)

			'Loop through the list of notifees informing the ones that need to know...
			For Each oNotify In mcolNotifeesTicks.Values
				If oNotify.Contains(sKey) Then
					oNotify.DataNotify.NotifyTrades(oRTData, afTicks, adTimes)
				End If
			Next
		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCorrelationId)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
			"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCorrelationId, False)
		End Try
	End Sub

	''' <summary>
	''' Releases the data object for the key only when no subscriber of either kind still lists it.
	''' Otherwise the held reference is kept.
	''' </summary>
	Private Sub KeepDataObjectAlive(ByVal sKey As String)
		Dim oListOT As CNotifyTick
		Dim oListOTTicks As CNotifyTicks

		'Check to see if the OpenTick Data object is still being used...
		'If so don't bother with the following...

		For Each oListOT In mcolNotifeesTick.Values
			If oListOT.Contains(sKey) = True Then
				Exit Sub
			End If
		Next

		For Each oListOTTicks In mcolNotifeesTicks.Values
			If oListOTTicks.Contains(sKey) = True Then
				Exit Sub
			End If
		Next


		'Remove the reference to the OpenTick Data object...
		If mcolDataObjects.Contains(sKey) = True Then
			' Item returns Object; Option Strict Off lets it be passed where IOTRTData is
			' expected.
			moSignalWatch.FreeDataReferenceEx(mcolDataObjects.Item(sKey), Me, Me)
			mcolDataObjects.Remove(sKey)
		End If

	End Sub

	''' <summary>
	''' The parts are joined with "-", and the symbol type is written by its enum member name, not
	''' its number.
	''' </summary>
	Private Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As String
		Key = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType.ToString
	End Function

	''' <summary>
	''' Pairs one bar/tick subscriber with its symbol keys, with no duplicates kept. Once disposed,
	''' Add, Remove and Contains fail because the list is Nothing.
	''' </summary>
	Private Class CNotifyTick
		Implements IDisposable

		Private moNotify As IOTDataNotify
		Private mcolNotifyList As New ArrayList

		Friend Sub New(ByVal oNotify As IOTDataNotify)
			MyBase.new()
			moNotify = oNotify
		End Sub

		Friend Sub Dispose()
			moNotify = Nothing
			mcolNotifyList = Nothing

			GC.SuppressFinalize(Me)
		End Sub
		Private Sub Disposer() Implements IDisposable.Dispose
			Dispose()
		End Sub

		Friend Sub Add(ByVal sKey As String)
			If Not (mcolNotifyList.Contains(sKey)) Then
				mcolNotifyList.Add(sKey)
			End If
		End Sub

		Friend Sub Remove(ByVal sKey As String)
			mcolNotifyList.Remove(sKey)
		End Sub

		Friend Function Contains(ByVal sKey As String) As Boolean
			Contains = mcolNotifyList.Contains(sKey)
		End Function

		''' <summary>
		''' Returns the live list, not a copy. Callers that dispose the wrapper must clone it first.
		''' </summary>
		Friend ReadOnly Property Keys() As ArrayList
			Get
				Keys = mcolNotifyList
			End Get
		End Property

		Friend ReadOnly Property DataNotify() As IOTDataNotify
			Get
				DataNotify = moNotify
			End Get
		End Property
	End Class

	''' <summary>
	''' Same as CNotifyTick, but for trade-list subscribers.
	''' </summary>
	Private Class CNotifyTicks
		Implements IDisposable


		Private moNotify As IOTDataNotifyTicks
		Private mcolNotifyList As New ArrayList

		Friend Sub New(ByVal oNotify As IOTDataNotifyTicks)
			MyBase.new()
			moNotify = oNotify
		End Sub

		Friend Sub Dispose()
			moNotify = Nothing
			mcolNotifyList = Nothing

			GC.SuppressFinalize(Me)
		End Sub
		Private Sub Disposer() Implements IDisposable.Dispose
			Dispose()
		End Sub


		Friend Sub Add(ByVal sKey As String)
			If Not (mcolNotifyList.Contains(sKey)) Then
				mcolNotifyList.Add(sKey)
			End If
		End Sub

		Friend Sub Remove(ByVal sKey As String)
			mcolNotifyList.Remove(sKey)
		End Sub

		Friend Function Contains(ByVal sKey As String) As Boolean
			Contains = mcolNotifyList.Contains(sKey)
		End Function

		''' <summary>
		''' Also the live list; RemoveNotifyTicks clones it before calling Dispose.
		''' </summary>
		Friend ReadOnly Property Keys() As ArrayList
			Get
				Keys = mcolNotifyList
			End Get
		End Property

		Friend ReadOnly Property DataNotify() As IOTDataNotifyTicks
			Get
				DataNotify = moNotify
			End Get
		End Property
	End Class
End Class
