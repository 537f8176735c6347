' Manages real-time and historical data requests for one symbol. It keeps an array of
' periodicity/compression records (maryPCS, with mnPCCount entries in use), a list of
' field-interest masks and a list of notifiees. Public entry points register or remove timeframes,
' queue open-handle and data requests through goOTProcessCallback, and work out which real-time
' fields the data server should push. After bars are reduced or stored data is cleared, every
' notifiee is told, with CAnalyze instances first in ReduceBars. Treasury BPS and pair-trader
' symbols forward start and request calls to the child CRTData objects held in mcolRTData.
Option Strict On
Option Explicit On

Imports VTBase70
Imports VTBase70.enuField
Imports VTUtility70.modUtilityMain

<ComClass("D8666B2C-37CE-4B83-AE23-34947B269EDA", "201406E3-580B-4AD1-93FA-4D5FD0E5CD6C")>
Partial Public Class CRTData
    Implements VTBase70.IOTRTData
    Implements VTBase70.IOTDataNotify

   ''' <summary>
   ''' Gives every child CRTData in mcolRTData back to the data server, passing Me as the holder of
   ''' the reference. The list is then replaced with an empty one, so a second call frees nothing.
   ''' If the exception filter accepts an error, it is logged and not rethrown, as in every public
   ''' member below.
   ''' </summary>
   Public Sub TerminateGroup() Implements VTBase70.IOTRTData.TerminateGroup
      Dim sNativeInfo As String = String.Empty
      Try
         Dim oRTData As CRTData
         For Each oRTData In mcolRTData.Values
            goDataServer.FreeReference(oRTData, Me)
         Next oRTData
         mcolRTData = New SortedList(Of String, CRTData)
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Throws away stored bars for every timeframe and marks them for reload. It does nothing in the
   ''' real-time profile, while the data service is disconnected, or for Treasury BPS symbols, whose
   ''' data lives in their components.
   ''' </summary>
   Private Sub CompactData(ByVal bRefresh As Boolean)
      Dim nPC As Int32
      Dim oSaveDB As VTBase70.INSLoadSave

      If goWorld.ProfileMode = enuProfileMode.enuRT Then Exit Sub
      If Not goDataServer.RTConnected(enuService.enuServiceAll) Then Exit Sub
      If mnSymbolType = VTBase70.enuSymbolType.enuSymbolTypeTreasuryBPS Then Exit Sub

      'Remove all database data
      oSaveDB = moLoadSave
      ' With no load/save object, no flags change, but the notifiees below are still told.
      If Not (oSaveDB Is Nothing) Then
         For nPC = 0 To mnPCCount - 1
            ' A read-only store is left on disk, but the in-memory flags below are still reset, so
            ' a reload is still scheduled.
            If Not oSaveDB.ReadOnly Then
               oSaveDB.DeleteSymbol(msSymbol, msCountry, maryPCS(nPC).oTradePeriodPC.Exchange, mnSymbolType, msDataPath, goWorld.ProfileMode, maryPCS(nPC).Periodicity, maryPCS(nPC).Compression, bRefresh)
            End If
            ' Timeframes that may request data become pending and outdated so a later request
            ' refetches them. The others are marked as loaded and current so nothing waits on
            ' them.
            If AllowRequestData(maryPCS(nPC).Periodicity) Then
               maryPCS(nPC).DataLoadIsPending = True
               maryPCS(nPC).InitialDataLoaded = False   'Remove any loaded data
               maryPCS(nPC).DataOutdated = True         'Refresh data
            Else
               maryPCS(nPC).DataLoadIsPending = False
               maryPCS(nPC).InitialDataLoaded = True
               maryPCS(nPC).DataOutdated = False
            End If
         Next nPC
      End If

      'Send a change to all notifees
      Dim oNotify As IOTDataNotify
      ' SeizeDPUsage is sent with periodicity 0 and compression 0 because the change covers every
      ' timeframe, not just one.
      For Each oNotify In mcolNotify
         If Not oNotify Is Nothing Then
            oNotify.NotifyChange(Me, enuDataChangedType.enuRTData_SeizeDPUsage, CType(0, enuPeriodicity), 0)
         End If
      Next
   End Sub

   ''' <summary>
   ''' For each timeframe, trims the data processor down to its MinRecs minimum. Only when
   ''' ReduceData reports a change is the processor rerun and the change announced for that
   ''' periodicity/compression.
   ''' </summary>
   Public Sub ReduceBars() Implements VTBase70.IOTRTData.ReduceBars
      Dim sNativeInfo As String = String.Empty
      Try
         Dim nPC As Int32
         Dim bRefresh As Boolean

         Dim oNotify As IOTDataNotify = Nothing
            For nPC = 0 To mnPCCount - 1
               bRefresh = False
               With maryPCS(nPC)
                  ' ReduceData's Boolean result is the only signal that bars were removed. When it
                  ' is False, no reprocessing or notification happens for this timeframe.
                  If .oDP.ReduceData(.MinRecs) Then
                     .oDP.ProcessDP(False, False, 0, gbTraceData)
                     bRefresh = True
                  End If
               End With

               'Send a change to all notifees
               If bRefresh Then
               ' Two passes over the same list keep the order that the comment above relies on. An
               ' analytic that a chart depends on is recalculated before any chart redraws.
               For Each oNotify In mcolNotify
                  If Not oNotify Is Nothing Then
                     'Notify analytics first, and then everything else
                     'This forces the calculation update to take place before charts
                     If TypeOf oNotify Is CAnalyze Then
                        oNotify.NotifyChange(Me, enuDataChangedType.enuRTData_ReduceBarsPC, maryPCS(nPC).Periodicity, maryPCS(nPC).Compression)
                     End If
                  End If
               Next
               ' The second pass reaches every non-null notifiee that is not CAnalyze, so each one
               ' gets exactly one ReduceBarsPC call per changed timeframe.
               For Each oNotify In mcolNotify
                  If Not oNotify Is Nothing Then
                     If Not (TypeOf oNotify Is CAnalyze) Then
                        oNotify.NotifyChange(Me, enuDataChangedType.enuRTData_ReduceBarsPC, maryPCS(nPC).Periodicity, maryPCS(nPC).Compression)
                     End If
                  End If
               Next
               End If
            Next nPC

      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

    ''' <summary>
    ''' Overload without a reload flag: it always takes the normal registration path.
    ''' </summary>
    Public Sub AddPCToLoad(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Int16, ByVal nMinRec As Int32) Implements VTBase70.IOTRTData.AddPCToLoad
        Dim sNativeInfo As String = String.Empty
        Try
            AddPCToLoad(nPeriodicity, nCompression, nMinRec, False)
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

   ''' <summary>
   ''' When bForceReload is True the call is ignored completely and no timeframe is registered. Only
   ''' the False path reaches PCRecord.
   ''' </summary>
   Public Sub AddPCToLoad(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Int16, ByVal nMinRec As Int32, ByVal bForceReload As Boolean) Implements VTBase70.IOTRTData.AddPCToLoad
      Dim sNativeInfo As String = String.Empty
      Try
         If bForceReload Then
            'ctlDataChart/ctlQuoteBoard isn't calling RemoveDatePeriodicityInterest()
            'causing the collection of PC to Load to have outdated PC duplicates, which
            'results in unwanted behavior.
            'Change to add ability to Reload like DataAnalysis
            Exit Sub
         End If

         'Already In process of Reload?
         'ctlDataChart replaces Me.PCRecord with Me.AddPCToLoad
         Call PCRecord(nPeriodicity, nCompression, nMinRec)

      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         ' PCRecord's return value, the timeframe's index in maryPCS, is discarded here; the call
         ' is made only to make sure the record exists.
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Thin interface wrapper. If an error is caught and logged, the function falls through and
   ''' returns the default Date.
   ''' </summary>
   Public Function GetRTFieldDate(ByVal nFieldID As VTBase70.enuField) As Date Implements VTBase70.IOTRTData.GetRTFieldDate
      Dim sNativeInfo As String = String.Empty
      Try
         Return IOTRTData_GetRTFieldDate(nFieldID)
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns Nothing instead of a string when an error is caught and logged.
   ''' </summary>
   Public Function GetRTFieldString(ByVal nFieldID As VTBase70.enuField) As String Implements VTBase70.IOTRTData.GetRTFieldString
      Dim sNativeInfo As String = String.Empty
      Try
         Return IOTRTData_GetRTFieldString(nFieldID)
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns 0 when an error is caught and logged, so a 0 from this call may mean either a zero
   ''' field or a failure.
   ''' </summary>
   Public Function GetRTFieldDouble(ByVal nFieldID As VTBase70.enuField) As Double Implements VTBase70.IOTRTData.GetRTFieldDouble
      Dim sNativeInfo As String = String.Empty
      Try
         Return IOTRTData_GetRTFieldDouble(nFieldID)
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

    ''' <summary>
    ''' Public helper outside the IOTRTData interface. It reads statistics through
    ''' IOTRTData_GetRTStatistic and returns Nothing on a logged error.
    ''' </summary>
    Public Function GetRTStat(ByVal nFieldID As VTBase70.enuField) As String
        Dim sNativeInfo As String = String.Empty
        Try
            Return IOTRTData_GetRTStatistic(nFieldID)
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

   ''' <summary>
   ''' Removes the first record matching both periodicity and compression by shifting later entries
   ''' down one place. Example: with 3 records and a match at index 0, entries 1 and 2 move to 0 and
   ''' 1, and mnPCCount becomes 2. With no match, nothing changes.
   ''' </summary>
   Public Sub RemoveTimeframe(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Int16) Implements VTBase70.IOTRTData.RemoveTimeframe
      Dim sNativeInfo As String = String.Empty
      Try
         Dim nPC As Int32
         Dim nPC2 As Int32

         For nPC = 0 To mnPCCount - 1
            If nPeriodicity = maryPCS(nPC).Periodicity And nCompression = maryPCS(nPC).Compression Then
               'Found it
               For nPC2 = nPC To mnPCCount - 2
                  maryPCS(nPC2) = maryPCS(nPC2 + 1)
               Next nPC2
               mnPCCount = mnPCCount - 1
               ' ReDim Preserve takes an upper bound, so after this the array's upper bound equals
               ' the new count.
               ReDim Preserve maryPCS(mnPCCount)
               Exit For
            End If
         Next nPC

      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Appends a field mask and returns a handle equal to mlFIELDINTERESTHANDLEOFFSET plus the slot
   ''' index. For example, the third registration gets offset + 2. The combined mask is pushed to
   ''' the server at once.
   ''' </summary>
   Public Function AddFieldInterest(ByVal lFieldInterest As VTBase70.enuField) As Int32 Implements VTBase70.IOTRTData.AddFieldInterest
      Dim sNativeInfo As String = String.Empty
      Try
         Dim lHandle As Int32 = mlFIELDINTERESTHANDLEOFFSET + mnNumFieldInterest
         ' The array grows by one slot on every call and never shrinks, so removed slots keep
         ' their index and handles already given out stay valid.
         ReDim Preserve malFieldInterest(mnNumFieldInterest)
         malFieldInterest(mnNumFieldInterest) = lFieldInterest
         mnNumFieldInterest = mnNumFieldInterest + 1
         SetFieldInterest()
         Return lHandle
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   ''' <summary>
   ''' Turns a handle back into a slot index by subtracting the offset. Handle 0 and out-of-range
   ''' handles are silently ignored.
   ''' </summary>
   Public Sub RemoveFieldInterest(ByVal lHandle As Int32) Implements VTBase70.IOTRTData.RemoveFieldInterest
      Dim sNativeInfo As String = String.Empty
      Try
         If lHandle = 0 Then Exit Sub
         lHandle = lHandle - mlFIELDINTERESTHANDLEOFFSET
         If lHandle >= 0 And lHandle < mnNumFieldInterest Then
            ' The slot is zeroed rather than removed, so it adds nothing to the OR in
            ' SetFieldInterest while later slots keep their handles.
            malFieldInterest(lHandle) = CType(0, enuField)
            SetFieldInterest()
         Else
            'Illegal operation
         End If
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Replaces the mask in an existing slot and recomputes the combined interest. Handle checks are
   ''' the same as in RemoveFieldInterest.
   ''' </summary>
   Public Sub UpdateFieldInterest(ByVal lHandle As Int32, ByVal lFieldInterest As VTBase70.enuField) Implements VTBase70.IOTRTData.UpdateFieldInterest
      Dim sNativeInfo As String = String.Empty
      Try
         If lHandle = 0 Then Exit Sub
         lHandle = lHandle - mlFIELDINTERESTHANDLEOFFSET
         If lHandle >= 0 And lHandle < mnNumFieldInterest Then
            malFieldInterest(lHandle) = lFieldInterest
            SetFieldInterest()
         Else
            'Illegal operation
         End If
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Builds the combined field mask for this symbol's server handle and pushes it to the data
   ''' server. It then zeroes cached values for fields no longer in the mask, so they cannot show
   ''' stale numbers. Without an open handle (mnHandle = 0) it does nothing.
   ''' </summary>
   Public Sub SetFieldInterest() Implements VTBase70.IOTRTData.SetFieldInterest
      Dim sNativeInfo As String = String.Empty
      Dim bDP As Boolean
      Try
         Dim lFieldInterest As VTBase70.enuField
         Dim nPC As Int32
         Dim nIndex As Int32

         If mnHandle = 0 Then Exit Sub
         For nPC = 0 To mnPCCount - 1
            ' bDP becomes True if any registered timeframe is daily or weekly.
            If maryPCS(nPC).Periodicity = enuPeriodicity.enuPeriodDaily Or _
               maryPCS(nPC).Periodicity = enuPeriodicity.enuPeriodWeekly Then
               bDP = True
            End If
         Next nPC
         'Adding LAST as a base.  Later remove if necessary
         lFieldInterest = CType(enuFieldLast _
                              Or enuFieldTradeSize _
                              Or enuFieldTradeTime, enuField)
         ' Daily or weekly bars need the full OHLC/volume set plus net percent and previous close.
         ' Example: one daily timeframe and one registered Bid mask give Last, TradeSize,
         ' TradeTime, Open, High, Low, Volume, NetPct, PrevClose and Bid.
         If bDP Then
            lFieldInterest = CType(lFieldInterest Or enuFieldOpen Or enuFieldHigh Or enuFieldLow Or enuFieldLast Or enuFieldVolume, enuField)
            lFieldInterest = CType(lFieldInterest Or enuFieldNetPct Or enuFieldPrevClose, enuField)
         End If
         ' Zeroed slots left by RemoveFieldInterest add nothing to the OR.
         For nIndex = 0 To mnNumFieldInterest - 1
            lFieldInterest = CType(lFieldInterest Or malFieldInterest(nIndex), enuField)
         Next nIndex

         ' The server's copy is set before the local caches are cleared, so the mask sent always
         ' covers every field kept below.
         goDataServer.FieldInterest(mnHandle) = lFieldInterest

         'Now clear out any fields that are no longer of interest
         If (lFieldInterest And enuFieldOpen) = 0 Then mfFieldOpen = 0
         If (lFieldInterest And enuFieldHigh) = 0 Then mfFieldHigh = 0
         If (lFieldInterest And enuFieldLow) = 0 Then mfFieldLow = 0
         If (lFieldInterest And enuFieldLast) = 0 Then mfFieldLast = 0
         If (lFieldInterest And enuFieldPrevClose) = 0 Then mfFieldPrevClose = 0
         If (lFieldInterest And enuFieldBid) = 0 Then mfFieldBid = 0
         If (lFieldInterest And enuFieldAsk) = 0 Then mfFieldAsk = 0
         If (lFieldInterest And enuFieldVolume) = 0 Then mfFieldVolume = 0
         If (lFieldInterest And enuFieldOpenInt) = 0 Then mfFieldOpenInt = 0
         If (lFieldInterest And enuFieldTradeSize) = 0 Then mfFieldTradeSize = 0
         If (lFieldInterest And enuFieldBidSize) = 0 Then mfFieldBidSize = 0
         If (lFieldInterest And enuFieldAskSize) = 0 Then mfFieldAskSize = 0
         If (lFieldInterest And enuFieldBidExchange) = 0 Then msFieldBidExchange = ""
         If (lFieldInterest And enuFieldAskExchange) = 0 Then msFieldAskExchange = ""
         If (lFieldInterest And enuFieldTradeTime) = 0 Then mdFieldTradeTime = Date.MinValue
         If (lFieldInterest And enuField52WeekHigh) = 0 Then mfField52WeekHigh = 0
         If (lFieldInterest And enuField52WeekLow) = 0 Then mfField52WeekLow = 0
         If (lFieldInterest And enuFieldNet) = 0 Then mfFieldNet = 0
         If (lFieldInterest And enuFieldNetPct) = 0 Then mfFieldNetPct = 0
         If (lFieldInterest And enuFieldBidIndicator) = 0 Then msFieldBidIndicator = ""
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

    ''' <summary>
    ''' Treasury BPS symbols have no handle of their own. Each component is enabled and started with
    ''' the same flag, then the method returns.
    ''' </summary>
    Public Sub StartRT(ByVal bRequestData As Boolean) Implements VTBase70.IOTRTData.StartRT
      Dim sNativeInfo As String = String.Empty
      Try
         If mnSymbolType = VTBase70.enuSymbolType.enuSymbolTypeTreasuryBPS Then
            Dim oTreasuryComponent As CRTData
            For Each oTreasuryComponent In mcolRTData.Values
               oTreasuryComponent.Enabled = True
               oTreasuryComponent.StartRT(bRequestData)
            Next
            Exit Sub
         End If
         ' Only native data sources open a handle or request data here.
         If Not mbNativeDataSource Then Exit Sub

         ' Priority is chart-level when UI objects reference this symbol and bulk otherwise.
         ' Compression -1 and the Nothing dates mean no particular timeframe is meant.
         If mnHandle = 0 Then
            'MarketSymbol
            Dim eTestPriority As enuSymbolTestPriority = CType(IIf(HasUIReferences, enuSymbolTestPriority.enuPriorityChart, enuSymbolTestPriority.enuPriorityBulk), enuSymbolTestPriority)
            goOTProcessCallback.CmdRequestAddDataItem(enuCommandId.enuOpenHandle, Me, enuPeriodicity.enuPeriodInvalid, -1, Nothing, Nothing, -1, eTestPriority, enuProcessRequire.SameMode, False, False)
         End If
         ' Data is requested right after the open-handle command is queued, whether or not that
         ' command has finished.
         If bRequestData Then
            Call RequestMissingData(False)
         End If
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

    ''' <summary>
    ''' Requests intraday data for every timeframe not yet requested, or for all of them when bForce
    ''' is True. Bad symbols are skipped entirely.
    ''' </summary>
    Public Sub RequestMissingData(ByVal bForce As Boolean) Implements VTBase70.IOTRTData.RequestMissingData
        Dim sNativeInfo As String = String.Empty
        Try
        If mbBadSymbol Then Exit Sub

        Dim nPC As Integer
        For nPC = 0 To mnPCCount - 1
            If bForce Or Not maryPCS(nPC).bDataRequested Then
                RequestIntradayDataByIndex(nPC)
            End If
        Next nPC
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Loads stored data and then requests fresh data for every timeframe. With bWaitComplete it
   ''' also blocks, pumping events, until the load finishes, the application exits, the user
   ''' cancels, or nTimeout seconds pass.
   ''' </summary>
   Public Sub RequestAllMissingData(ByVal bWaitComplete As Boolean, ByVal nTimeout As Int32) Implements VTBase70.IOTRTData.RequestAllMissingData
      Dim sNativeInfo As String = String.Empty
      Try
         Dim nPC As Int32
         Dim dProcessTime As Date

         'Request all data
         For nPC = 0 To mnPCCount - 1
            Call LoadDataByIndex(nPC)
            Call RequestIntradayDataByIndex(nPC)
         Next nPC

         If bWaitComplete Then
            ' A timeout of zero or less falls back to twice the data server's timeout. For
            ' example, a server timeout of 30 gives 60 seconds.
            If nTimeout <= 0 Then nTimeout = 2 * goDataServer.Timeout
            goProcess.ProcessMajor = VTBase70.modLocalize.TL("%1: downloading data...", msSymbol)
            dProcessTime = Date.Now

            ' If the data is already current, the wait loop is skipped, even though requests were
            ' sent above.
            If DataOutdated Then
               Do Until DataLoadDone Or goGlobals.gbExit Or goProcess.ProcessIsCanceled
                  'Check for timeout
                  If Now.Subtract(dProcessTime).TotalSeconds > nTimeout Then Throw New System.ApplicationException("Data download timeout.")
                  goProcess.DoEvents(True)
               Loop
            End If
         End If

      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Requests one timeframe's bars from dStartDate up to the current data time, registering the
   ''' timeframe first if needed. Nothing happens for bad symbols or periodicities that may not
   ''' request data.
   ''' </summary>
   Public Sub RequestMissingDataEx(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Int16, ByVal dStartDate As Date) Implements VTBase70.IOTRTData.RequestMissingDataEx
      Dim sNativeInfo As String = String.Empty
      Try
         Dim nPC As Int32
         Dim eTestPriority As enuSymbolTestPriority

         If mbBadSymbol Then Exit Sub
         If Not AllowRequestData(nPeriodicity) Then Exit Sub

         ' A minimum-record argument of -1 is passed, and the returned index selects the record to
         ' update.
         nPC = PCRecord(nPeriodicity, nCompression, -1)
         With maryPCS(nPC)
            .bDataSavedUpToDate = True 'Flag as final since this is only called from CltDataChart
            .dStartDate = dStartDate

            ' Ticks end at the raw current data time; other periodicities end at the trade date
            ' containing it. IIf evaluates both branches, so MakeTradeDate is called even for
            ' ticks.
            .dEndDate = CDate(IIf(.Periodicity = enuPeriodicity.enuPeriodTicks, DataNow, .oTradePeriodPC.MakeTradeDate(DataNow)))
            ' The +1 counts both end bars. If NumTradeBarsBetween returns 4, for example, 5
            ' records are requested.
            .lNumRecsRequested = .oTradePeriodPC.NumTradeBarsBetween(.dStartDate, .dEndDate) + 1

            ' Marking the record pending and outdated, and stamping dRequested, lets the timeout
            ' registered below and the load logic follow this request.
            .DataLoadIsPending = True
            .DataOutdated = True        'Need to get Data
            .dRequested = goGlobals.OT_Now
            If Not mbBadSymbol Then
               goDataServer.AddTimeOut(Me)
               If goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then
                  TraceInfo("RequestMissingDataEx: " & msSymbol & _
                            " " & CType(.Periodicity, Integer) & "/" & CType(.Compression, Integer) & _
                            ", " & Strings.Format(.dStartDate) & "-" & Strings.Format(.dEndDate) & _
                            ", Call Stack:" & ControlChars.NewLine & New System.Diagnostics.StackTrace().ToString)
               End If
               eTestPriority = CType(IIf(HasUIReferences, enuSymbolTestPriority.enuPriorityChart, enuSymbolTestPriority.enuPriorityBulk), enuSymbolTestPriority)
               ' Queues the download with the dates and count just computed. Priority is chart or
               ' bulk depending on UI references, as in StartRT.
               goOTProcessCallback.CmdRequestAddDataItem(enuCommandId.enuRequestData, Me, .Periodicity, .Compression, .dStartDate, .dEndDate, .lNumRecsRequested, eTestPriority, enuProcessRequire.SameMode, False, False)
            End If
            ' The record counts as requested after this method, so RequestMissingData(False) will
            ' skip it.
            .bDataRequested = True
         End With
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Makes sure the timeframe is registered, loads its stored data, then requests fresh intraday
   ''' data, in that order.
   ''' </summary>
   Public Sub RequestIntradayDataPCSpecific(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Int16) Implements VTBase70.IOTRTData.RequestIntradayDataPCSpecific
      Dim sNativeInfo As String = String.Empty
      Try
         Dim nPC As Int32
         Dim oRTData As CRTData

         nPC = PCRecord(nPeriodicity, nCompression, -1)
         LoadDataByIndex(nPC)
         RequestIntradayDataByIndex(nPC)

         ' Treasury BPS and pair-trader symbols depend on their components. Each child is enabled
         ' and asked for the same timeframe recursively.
         If mnSymbolType = VTBase70.enuSymbolType.enuSymbolTypeTreasuryBPS OrElse _
            Me.mbPairTrader Then
            For Each oRTData In mcolRTData.Values
               oRTData.Enabled = True
               oRTData.RequestIntradayDataPCSpecific(nPeriodicity, nCompression)
            Next
         End If
      Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
         VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub


End Class
