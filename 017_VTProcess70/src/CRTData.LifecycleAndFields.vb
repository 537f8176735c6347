' Merges live quote fields into stored bars and drives the load, reload, save and dispose cycle of
' the per-periodicity data entries in maryPCS, indexed 0 to mnPCCount - 1. Loading either fills
' each entry from its own source, then loads quote fields and notifies listeners, or, for
' composite and pair-trader symbols, loads every member object first and builds composite data
' from them. ReloadData tears everything down, rebuilds each entry's trade period and data object,
' then reloads. SaveData flushes buffered ticks into each entry's data before saving, and Dispose
' marks every entry as needing a reload.
Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic.ControlChars

Imports VTBase70

Imports VTExchangeMgr70

Imports VTUtility70
Imports VTUtility70.CRegValue

Imports VTVotingEngine70
Imports VTVotingEngine70.CPC

Imports VTPatternEngine70

Imports VTGraphs70

Imports VTRTManager70

Imports VTWeb70

Imports System.Runtime.InteropServices

Partial Public Class CRTData
	Implements IOTRTData
	Implements IOTDataNotify

	''' <summary>
	''' Rewrites only the last stored bar, and returns True only when that bar was changed. It
	''' returns False (the default) when there is no data object, the quote is incomplete, there are
	''' no records, the quote falls in a different bar, or nothing differs.
	''' </summary>
	Private Function UpdateDailyBar(ByVal nIndex As Integer, ByVal nFieldsMask As Integer) As Boolean
	
		' Date values (as dates and full bar dates)
		Dim dPriorDate As Date
		Dim dFullBarDate As Date
		' Price values
		Dim fOpen As Single
		Dim fHigh As Single
		Dim fLow As Single
		Dim fClose As Single
		Dim fVolume As Single
		Dim nNumRec As Integer
		
		' The empty branches skip the update and fall through to the default False result.
		If (maryPCS(nIndex).oDP Is Nothing) Then
			
		ElseIf mdFieldTradeTime = System.DateTime.MinValue Or mfFieldOpen = 0 Or mfFieldHigh = 0 Or mfFieldLow = 0 Or mfFieldClose = 0 Then
		ElseIf (mnSymbolType = enuSymbolType.enuSymbolTypeCash And mfFieldVolume = 0) Then
		Else
			nNumRec = maryPCS(nIndex).oDP.NumRec
			If nNumRec > 0 Then
				dPriorDate = maryPCS(nIndex).oDP.Date(nNumRec - 1)
				fOpen = maryPCS(nIndex).oDP.Open(nNumRec - 1)
				fHigh = maryPCS(nIndex).oDP.High(nNumRec - 1)
				fLow = maryPCS(nIndex).oDP.Low(nNumRec - 1)
				fClose = maryPCS(nIndex).oDP.Close(nNumRec - 1)
				fVolume = maryPCS(nIndex).oDP.Volume(nNumRec - 1)
	
				With maryPCS(nIndex)
					' The quote's trade time is mapped to a bar date for this entry's trade
					' period. Only when it matches the last bar's date is that bar updated; no new
					' bar is appended here.
					dFullBarDate = .oTradePeriodPC.MakeTradeDate(mdFieldTradeTime)
					If (dFullBarDate = dPriorDate) Then
			
						' Skips a write when nothing would change. Non-daily entries compare only
						' high and low, while daily entries also compare open, close against the
						' last price, and volume.
						If ((fHigh = CSng(mfFieldHigh)) And (fLow = CSng(mfFieldLow)) And ((maryPCS(nIndex).Periodicity <> enuPeriodicity.enuPeriodDaily) Or ((fOpen = CSng(mfFieldOpen)) And (fClose = CSng(mfFieldLast)) And (mfFieldVolume = fVolume)))) Then
							Exit Function
						End If
			
						' Daily bars take each masked field from the quote as is.
						If (maryPCS(nIndex).Periodicity = enuPeriodicity.enuPeriodDaily) Then
							If nFieldsMask And enuField.enuFieldOpen Then fOpen = mfFieldOpen
							If nFieldsMask And enuField.enuFieldHigh Then fHigh = mfFieldHigh
							If nFieldsMask And enuField.enuFieldLow Then fLow = mfFieldLow
							If nFieldsMask And enuField.enuFieldClose Then fClose = mfFieldClose
							If nFieldsMask And enuField.enuFieldVolume Then fVolume = mfFieldVolume
						Else
							' Non-daily bars only ever widen their range from the quote. If the
							' mask has neither the high nor the low bit, the bar is left alone.
							If (nFieldsMask And (enuField.enuFieldHigh Or enuField.enuFieldLow)) = 0 Then Exit Function
							If nFieldsMask And enuField.enuFieldHigh Then
								If mfFieldHigh > fHigh Then fHigh = mfFieldHigh
							End If
							If nFieldsMask And enuField.enuFieldLow Then
								If mfFieldLow < fLow Then fLow = mfFieldLow
							End If
						End If
			
						' Keeps low the minimum and high the maximum of the four prices. With open
						' 10, high 12, low 9 and close 13, high is below close, so high becomes
						' Max(12, Max(10, Max(9, 13))) = 13.
						If (nFieldsMask And OHLC_MASK) <> 0 Then
							If (fLow > fOpen) OrElse (fLow > fHigh) OrElse (fLow > fClose) Then
								fLow = System.Math.Min(fLow, System.Math.Min(fOpen, System.Math.Min(fHigh, fClose)))
							End If
							If (fHigh < fOpen) OrElse (fHigh < fLow) OrElse (fHigh < fClose) Then
								fHigh = System.Math.Max(fHigh, System.Math.Max(fOpen, System.Math.Max(fLow, fClose)))
							End If
						End If
			
						With maryPCS(nIndex).oDP
							' The bar keeps its existing date; only its prices and volume are
							' replaced.
							.SetDate(nNumRec - 1, dPriorDate)
							.SetPrice(nNumRec - 1, fOpen, fHigh, fLow, fClose, fVolume, 0)
						End With
						
						' Return true to number of bars changing
						UpdateDailyBar = True
					End If
				End With
			End If
		End If
		
	End Function
	
	Private Sub IOTRTData_LoadData(ByVal sPath As String, ByVal nSourceIndex As Short)
		
		Dim bTest As Boolean
		Dim oCriteria As CSymbol
		Dim oOTRTData As CRTData
		Dim oNotify As IOTDataNotify
		Dim nPC As Integer
		
		' mbLoadingData blocks re-entry while a load is under way, and the Finally block clears it
		' even after the early Exit Sub.
		If mbLoadingData Then Exit Sub
		
		Try
			mbLoadingData = True
			
			msPath = sPath
			
			mnSourceIndex = nSourceIndex
			
			' Composite and pair-trader symbols have no data of their own: each member is loaded,
			' and composite data is built per periodicity only if at least one member reports its
			' load done. If none does, nothing is built and no notification is sent.
			If mnSymbolType = enuSymbolType.enuSymbolTypeComposite OrElse mbPairTrader Then
				goProcess.ProcessIsDone = False
				
				' Setup criteria
				oCriteria = New CSymbol
				
				' One CSymbol is reused for every member; setting its type and symbol gives the
				' path name and index passed to that member's load.
				For Each oOTRTData In mcolRTData.Values
					
					oCriteria.SymType = oOTRTData.SymbolType
					oCriteria.Symbol = oOTRTData.Symbol
					goProcess.ProcessMajor = TL("%1: Loading data", oOTRTData.Symbol)
					oOTRTData.LoadData(oCriteria.PathName, oCriteria.PathIndex)
					bTest = bTest Or oOTRTData.DataLoadDone
				Next 
				
				goProcess.ProcessMajor = ""
				goProcess.ProcessIsDone = True
				oCriteria.Dispose()
				
				If bTest Then
					For nPC = 0 To mnPCCount - 1
						CompositeCreateDP(maryPCS(nPC).Periodicity, maryPCS(nPC).Compression)
					Next
					Exit Sub
				End If
				
			Else
				
				' Each entry is loaded from its own source in index order.
				For nPC = 0 To mnPCCount - 1
					LoadDataByIndex(nPC)
				Next 
				
				' In end-of-day profile mode, bars are reduced before the quote fields are loaded
				' from them.
				If goWorld IsNot Nothing AndAlso goWorld.ProfileMode = enuProfileMode.enuEOD Then
					ReduceBars()
				End If
				
				' Load fields right after the data
				LoadDataFields()
				
				' Compute the net change data.
				CUtility.CalculateNetChange(GetNetChangeDP, -1, mfFieldNet, mfFieldNetPct)
				
				' Notify after field data is loaded
				For Each oNotify In mcolNotify
					' Null entries in the notify collection are skipped.
					If Not (oNotify Is Nothing) Then
						oNotify.NotifyChange(Me, enuDataChangedType.enuRTData_StatusChanged, enuPeriodicity.enuPeriodInvalid, 0)
					End If
				Next 
				
			End If
		Finally
			mbLoadingData = False
		End Try
		
	End Sub
	
	''' <summary>
	''' Order matters here: existing data is destroyed and the server handle is closed before any
	''' purge. Then each entry gets a fresh trade period reference and data object, the handle is
	''' reopened, analysis is re-voted, and data is loaded again.
	''' </summary>
	Public Sub ReloadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean)
		
		Dim oAnalyze As CAnalyze
		Dim nPC As Integer
		Dim sFilter As String
		
		sFilter = String.Empty
		
		Try
			oAnalyze = Nothing
			
			Destroy()
			
			' Send shutdown message to the data server
			goDataServer.CloseHandle(Me, True)
			
			If bDelete Then
				' Purge all prior data
				CompactData(True)
			End If
				
			For nPC = 0 To mnPCCount - 1
				With maryPCS(nPC)
					' Periodicities below daily use the all-sessions exchange when mbAllSessions
					' is set; the others always use msExchange.
					.oTradePeriodPC = goTradePeriodMgr.GetReference( _
							msSymbol, msCountry, TIIf(mbAllSessions AndAlso (maryPCS(nPC).Periodicity < enuPeriodicity.enuPeriodDaily), msExchangeAll, msExchange), maryPCS(nPC).Periodicity, maryPCS(nPC).Compression, enuNSTimeZone.enuTZInvalid, Nothing)
					
					maryPCS(nPC).oDP = New CDP
				End With
				Call InitializeDP(maryPCS(nPC).oDP, maryPCS(nPC).Periodicity, maryPCS(nPC).Compression)
			Next nPC
			
			' The data server handle is reopened only for enabled symbols with a native data
			' source.
			If mbEnabled And mbNativeDataSource Then
				goDataServer.OpenHandle(Me, msSymbol, msCountry, msExchange, mnSymbolType)
			End If
			
			' The analysis reference is released right after Revote, so this call holds no
			' reference afterwards.
			oAnalyze = goAnalyzeServer.GetReference(msSymbol, msCountry, msExchange, mnSymbolType, Nothing)
			If Not (oAnalyze Is Nothing) Then
				oAnalyze.Revote()
				goAnalyzeServer.FreeReference(oAnalyze, Nothing)
			End If
			
			LoadData(msPath, mnSourceIndex)
		
			If bDownload Then RequestMissingData(True)
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, False)
		End Try
	End Sub
	
    Sub _IOTRTData_ReLoadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean) Implements VTBase70.IOTRTData.ReLoadData
        Me.ReloadData(bDelete, bDownload)
    End Sub

    Private Sub _IOTRTData_SaveData() Implements IOTRTData.SaveData
        Dim nNumNewRecs As Integer
        Dim bRevote As Boolean
		Dim nPC As Integer
		
		' Composite symbols are never saved, and nothing is saved while the data server is in
		' end-of-day mode.
		If mnSymbolType = enuSymbolType.enuSymbolTypeComposite Then Exit Sub
		
		If goDataServer.EOD Then Exit Sub
		
		For nPC = 0 To mnPCCount - 1
			' Entries still waiting for a load, or already saved, are skipped.
			If Not maryPCS(nPC).DataLoadIsPending Then
				If Not maryPCS(nPC).bDataSavedUpToDate Then
					If maryPCS(nPC).nTicks > 0 Then
						' Buffered ticks are folded into the data object first, so the save
						' includes them.
						nNumNewRecs = maryPCS(nPC).oDP.ProcessTicks(maryPCS(nPC).adTimes, maryPCS(nPC).afPrices, maryPCS(nPC).afVolume, maryPCS(nPC).nTicks)
					End If
					
					' An empty data object is not written, but the entry is still marked as saved.
					If maryPCS(nPC).oDP.NumRec > 0 Then
						SaveDP(maryPCS(nPC).oDP, maryPCS(nPC).Periodicity, maryPCS(nPC).Compression, maryPCS(nPC).MinRecs)
					End If
					
					maryPCS(nPC).bDataSavedUpToDate = True
				End If
			End If
		Next 
		
	End Sub
	
	Private Sub _IOTRTData_Dispose() Implements IOTRTData.Dispose
		
		Dim nPC As Integer
		Dim oNotify As IOTDataNotify
		
		' Listeners are told to stop using the data objects before those objects are disposed.
		For Each oNotify In mcolNotify
			If Not (oNotify Is Nothing) Then
				oNotify.NotifyChange(Me, enuDataChangedType.enuRTData_SeizeDPUsage, enuPeriodicity.enuPeriodInvalid, 0)
			End If
		Next 
		
		For nPC = 0 To mnPCCount - 1
			If Not (maryPCS(nPC).oDP Is Nothing) Then
				CType(maryPCS(nPC).oDP, IDisposable).Dispose()
			End If
			' Ensure reload data
			maryPCS(nPC).DataLoadIsPending = True
			maryPCS(nPC).InitialDataLoaded = False
		Next 
		
		mbCallLoadOTData = False
		mdStartDate = Nothing
		mbAdjustNumRec = False
		
		' Both price modifiers are reset, so the next load starts with no price modification.
		mfSavedPriceModifier = 0
		mfPriceModifier = 0
	End Sub
	
	''' <summary>
	''' Only the trade time is a date field; any other field returns the default Date value.
	''' </summary>
	Private Function IOTRTData_GetRTFieldDate(ByVal nField As enuField) As Date
		Dim udtReturn As Date
		
		Select Case nField
			Case enuField.enuFieldTradeTime
				udtReturn = mdFieldTradeTime
			Case Else
		End Select
		
		IOTRTData_GetRTFieldDate = udtReturn
	End Function
	
	''' <summary>
	''' Fields not listed here return 0.
	''' </summary>
	Private Function IOTRTData_GetRTFieldDouble(ByVal nField As enuField) As Double
		Dim curReturn As Double
		
		Select Case nField
			Case enuField.enuFieldOpen
				curReturn = mfFieldOpen
			Case enuField.enuFieldHigh
				curReturn = mfFieldHigh
			Case enuField.enuFieldLow
				curReturn = mfFieldLow
			Case enuField.enuFieldLast
				curReturn = mfFieldLast
			Case enuField.enuFieldClose
				curReturn = mfFieldClose
			Case enuField.enuFieldPrevClose
				curReturn = mfFieldPrevClose
			Case enuField.enuFieldBid
				curReturn = mfFieldBid
			Case enuField.enuFieldAsk
				curReturn = mfFieldAsk
			Case enuField.enuFieldVolume
				curReturn = mfFieldVolume
			Case enuField.enuFieldOpenInt
				curReturn = mfFieldOpenInt
			Case enuField.enuFieldTradeSize
				curReturn = mfFieldTradeSize
			Case enuField.enuFieldBidSize
				curReturn = mfFieldBidSize
			Case enuField.enuFieldAskSize
				curReturn = mfFieldAskSize
			Case enuField.enuField52WeekHigh
				curReturn = mfField52WeekHigh
			Case enuField.enuField52WeekLow
				curReturn = mfField52WeekLow
			Case enuField.enuFieldNet
				curReturn = mfFieldNet
			Case enuField.enuFieldNetPct
				curReturn = mfFieldNetPct
			Case Else
		End Select
		
		IOTRTData_GetRTFieldDouble = curReturn
	End Function
	
	''' <summary>
	''' Only the exchange and bid indicator fields are strings; all others return an empty string.
	''' </summary>
	Private Function IOTRTData_GetRTFieldString(ByVal nField As enuField) As String
		Dim strReturn As String
		
		Select Case nField
			Case enuField.enuFieldBidExchange
				strReturn = msFieldBidExchange
				
			Case enuField.enuFieldAskExchange
				strReturn = msFieldAskExchange
				
			Case enuField.enuFieldBidIndicator
				strReturn = msFieldBidIndicator
				
			Case Else
				strReturn = ""
				
		End Select
		
		IOTRTData_GetRTFieldString = strReturn
	End Function
	
	''' <summary>
	''' Returns every quote field as text, with numbers and the trade time converted by CStr under
	''' the current culture. The enuFieldAll value and unknown fields return an empty string.
	''' </summary>
	Private Function IOTRTData_GetRTStatistic(ByVal nField As enuField) As String Implements IOTRTData.GetRTStatistic
		Select Case nField
			Case enuField.enuFieldOpen
				Return CStr(mfFieldOpen)
			Case enuField.enuFieldHigh
				Return CStr(mfFieldHigh)
			Case enuField.enuFieldLow
				Return CStr(mfFieldLow)
			Case enuField.enuFieldLast
				Return CStr(mfFieldLast)
			Case enuField.enuFieldClose
				Return CStr(mfFieldClose)
			Case enuField.enuFieldPrevClose
				Return CStr(mfFieldPrevClose)
			Case enuField.enuFieldBid
				Return CStr(mfFieldBid)
			Case enuField.enuFieldAsk
				Return CStr(mfFieldAsk)
			Case enuField.enuFieldVolume
				Return CStr(mfFieldVolume)
			Case enuField.enuFieldOpenInt
				Return CStr(mfFieldOpenInt)
			Case enuField.enuFieldTradeSize
				Return CStr(mfFieldTradeSize)
			Case enuField.enuFieldBidSize
				Return CStr(mfFieldBidSize)
			Case enuField.enuFieldAskSize
				Return CStr(mfFieldAskSize)
			Case enuField.enuFieldBidExchange
				Return msFieldBidExchange
			Case enuField.enuFieldAskExchange
				Return msFieldAskExchange
				
			Case enuField.enuFieldTradeTime
				Return CStr(mdFieldTradeTime)
				
			Case enuField.enuField52WeekHigh
				Return CStr(mfField52WeekHigh)
			Case enuField.enuField52WeekLow
				Return CStr(mfField52WeekLow)
			Case enuField.enuFieldNet
				Return CStr(mfFieldNet)
			Case enuField.enuFieldNetPct
				Return CStr(mfFieldNetPct)
			Case enuField.enuFieldBidIndicator
				Return msFieldBidIndicator
			Case enuField.enuFieldAll
				Return ""
				
			Case Else
				' Invalid enumeration type... Not handled...
				Return ""
				
		End Select
		
	End Function
End Class
