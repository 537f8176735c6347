Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70

Partial Public Class CRTData
  Implements IOTRTData
  Implements IOTDataNotify

#Region "Definitions"
#End Region

#Region "Declarations"
  ''' <summary>
  ''' Returns -1 when the periodicity and compression pair is not registered. No set is created.
  ''' </summary>
  Public Function GetPCIndex(ByVal nPeriodicity As enuPeriodicity, _
                                   ByVal nCompression As Short) As Integer Implements IOTRTData.GetPCIndex
    'Common routine to make sure we are using the right index
    '   in the routine below. This function must be used
    '   so that application cannot specify the array index directly.

    Const sPROCEDURE_NAME As String = "CRTData:GetPCIndex"
    Dim sCODE_LOCATION As String = String.Empty

    Try

      Dim i As Integer

      For i = 0 To maryPCS.Length - 1
        If maryPCS(i).Periodicity = nPeriodicity _
        AndAlso maryPCS(i).Compression = nCompression Then
          GetPCIndex = i
          Exit Function
        End If
      Next

      '~~ Handle situation when nothing is found
      GetPCIndex = -1

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Function

  Public Sub RequestIntradayDataByPC(ByVal nPeriodicity As enuPeriodicity, _
                                              ByVal nCompression As Short) _
    Implements IOTRTData.RequestIntradayDataByPC
    'Common routine to make sure we are using the right index
    '   in the routine below. This function must be used
    '   if application cannot specify the array index directly.

    Const sPROCEDURE_NAME As String = "CRTData:RequestIntradayDataByPC"
    Dim sCODE_LOCATION As String = String.Empty

    Try

      Dim nPCIndex As Integer

      nPCIndex = GetPCIndex(nPeriodicity, nCompression)

      If nPCIndex >= 0 Then Call Me.RequestIntradayDataByIndex(nPCIndex)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Sub

  Private Sub RequestIntradayDataByIndex(ByVal nIndex As Integer)
    Const sPROCEDURE_NAME As String = "CRTData:RequestIntradayDataByIndex"
    Dim lngRecsReq As Integer
    Dim nPriority As enuSymbolTestPriority
    Dim lngPCIndex As Integer
    Dim bDataLoadPending As Boolean
    Dim dAdjustedStartDate As Date
    Dim dStartDate As Date
    Dim dEndDate As Date
    Dim dFirstSavedDate As Date
    Dim sMsgFmt As String
    Dim vMsgFmtParams() As Object
    Dim dDataNow As Date

    '~~ Check that marketbars can be populated from an OT LiveX source
    If Not AllowRequestData(Me.maryPCS(nIndex).Periodicity) Then Exit Sub

    ' A symbol that OnSymbolError has marked bad never requests again. Disabled objects, a zero
    ' handle and non-native sources also request nothing.
    If Me.mbBadSymbol Or Not Me.mbEnabled Or mnHandle = 0 _
    Or Not Me.mbNativeDataSource Then Exit Sub

    lngPCIndex = nIndex
    With Me.maryPCS(lngPCIndex)

      ' This is set before any branch, so every call leaves the set marked as saved up to date.
      ' OnDataChange clears it when too few bars arrive to be saved.
      .bDataSavedUpToDate = True

      dDataNow = DataNow()
      'Get now's trade date
      dEndDate = IIf(.Periodicity = enuPeriodicity.enuPeriodMinutes, dDataNow.AddMinutes(15) _
                        , .oTradePeriodPC.MakeTradeDate(dDataNow))

      If .oDP.NumRec <= 0 Then
        '~~ This is the first invocation for this CRTData object for the arbitrary PC. Therefore
        '   request the minimum number of records required.

        'Given now's time, start bars after this
        '   minus the minimum required records number.
        dAdjustedStartDate = .oTradePeriodPC.DateBarsAfter(dDataNow, -.MinRecs)
        bDataLoadPending = True

      ElseIf Me.maryPCS(nIndex).DataLoadIsPending Then
        '~~ There are both data in the oDP currently and a pending data load.
        '   We need to check all the time-related factors so that we only load data that exists

        dAdjustedStartDate = .oTradePeriodPC.DateBarsAfter(dDataNow, -.MinRecs + 1)
        dStartDate = dAdjustedStartDate

        dFirstSavedDate = .oDP.Date(0)
        If .dLastSaved <> #1/1/1900# Then
          'Get the last saved date to start from there.
          dAdjustedStartDate = AdjustStartDate( _
             .oDP.Date(.oDP.NumRec - 1), .dLastSaved, .oTradePeriodPC)
        End If

        'If OTLiveX has not been updated to current time since last saved, then request update here
        ' Otherwise, do not request more data.
        bDataLoadPending = (dAdjustedStartDate <= dEndDate)

        .DataLoadIsPending = bDataLoadPending
      Else
        'This will not likely ever happen. But trace it anyway to know if it ever does.
        sMsgFmt = "{0}:{1} {2}/{3}: RequestIntradayDataByIndex - DataLoadIsPending=False !!!"
        vMsgFmtParams = New Object() {msExchange, msSymbol, CInt(.Periodicity), .Compression}
        TraceInfo(sMsgFmt, vMsgFmtParams)
      End If

      If bDataLoadPending Then
        '~~ In the issuance of the request for data, go back one trade period for growing PCs. Do
        '   not go back for the minute periodicities.
        If .Periodicity <> enuPeriodicity.enuPeriodMinutes Then
          ' For non-minute sets the start moves back one more trade date, so the latest, possibly
          ' incomplete period is requested again. Minute sets keep the computed start.
          dAdjustedStartDate = .oTradePeriodPC.PrevTradeDate(dAdjustedStartDate)
        End If

        .dStartDate = dAdjustedStartDate
        .dEndDate = dEndDate
        .DataLoadIsPending = True
        .dRequested = Now()

        ' The timeout is registered and dRequested is stamped before the request goes out, so a
        ' request that never gets an answer can still be timed out.
        goDataServer.AddTimeOut(Me)

        ' Both ends count. If NumTradeBarsBetween returns 350, then 351 records are requested.
        lngRecsReq = .oTradePeriodPC.NumTradeBarsBetween _
                    (.dStartDate, .dEndDate) + 1

        If goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then
          TraceInfo("RequestIntradayDataByIndex: " _
                    & msSymbol _
                    & " " & CStr(.Periodicity) & "/" _
                    & CStr(.Compression) _
                    & ", " & Format(.dStartDate) & "-" _
                    & Format(.dEndDate) _
                    & ", Call Stack:" & vbCrLf _
                    & New System.Diagnostics.StackTrace().ToString)
        End If

        'When the views have been populated, prioritize view requests.
        'Otherwise, request the data in the background
        nPriority = CType(IIf(Me.HasUIReferences, _
                          enuSymbolTestPriority.enuPriorityChart, _
                          enuSymbolTestPriority.enuPriorityBulk), _
                          enuSymbolTestPriority)

        'The DataStreamer thread (the client) will call
        '  IOTProcess.AddSymbolDataItem (to be routed to the server)
        '  in order to define the symbol as active.
        goOTProcessCallback.CmdRequestAddDataItem _
                            (enuCommandId.enuRequestData, _
                            Me, _
                            .Periodicity, _
                            .Compression, _
                            .dStartDate, _
                            .dEndDate, _
                            lngRecsReq, _
                            nPriority, _
                            enuProcessRequire.None, _
                            False, False)

        .bDataRequested = True

      Else
        'Data load is not mandatory. Use the current data
        sMsgFmt = "{0}:{1} {2}/{3}: RequestIntradayDataByIndex - Data not requested. Now={4}, StartDate={5}, StartDateAdjusted={6}, FirstSavedDate={7}, LastSaved={8}"
        vMsgFmtParams = New Object() {msExchange, msSymbol, CInt(.Periodicity), .Compression _
                       , dDataNow, dStartDate, dAdjustedStartDate, dFirstSavedDate, .dLastSaved}
        TraceInfo(sMsgFmt, vMsgFmtParams)

        .bDataRequested = True
        .DataOutdated = False
        ' DataLoadIsPending is True only while NotifyForHistoricalUpdates runs and is cleared
        ' right after it. The set ends not pending and keeps its current bars.
        .DataLoadIsPending = True

        NotifyForHistoricalUpdates(nIndex, True)

        'Do not reset to .InitialDataLoaded = True --> When OTLiveX has the most
        '  current data, then no additional data will be sent
        '  and new data will not reach the data objects.
        .DataOutdated = False
        .DataLoadIsPending = False
      End If

    End With 'maryPCS(lngPCIndex)

  End Sub

  Public Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short) _
    Implements IOTRTData.LoadData
    'For now loads the data from MarketBars.

    Const sPROCEDURE_NAME As String = "CRTData:LoadData"
    Dim sCODE_LOCATION As String = String.Empty

    Try

      IOTRTData_LoadData(sPath, nSourceIndex)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Sub

  Private Sub LoadDataByIndex(ByVal nIndex As Integer)
    Const sPROCEDURE_NAME As String = "CRTData:LoadDataByIndex"

    Dim i As Integer
    Dim lngPCIndex As Integer

    Try

      lngPCIndex = nIndex
      i = 1
      '~~ Routine will only execute if there is no data
      '   This applies to the terminal level, but will be
      '   checked in officer as well for micro instances
      '   to make sure there is no data retrievel in
      '   server instance and on reconnect
      If Me.maryPCS(lngPCIndex).oDP Is Nothing Then Exit Sub

      With Me.maryPCS(lngPCIndex)
        ' Any nonzero NumRec, negative included, counts as already loaded.
        If .oDP.NumRec Then Exit Sub
        i = 2

        If .Compression <= 0 _
        Or (CInt(.Periodicity) = -100) _
        Or .MinRecs <= 0 _
        Or (.oTradePeriodPC Is Nothing) Then
          ' The raise is caught below, logged with progress label 2 and rethrown as CException.
          Err.Raise(-3, "CRTData:LoadDataByIndex", _
                    "Invalid Periodicity, Compression, MinRecs or TP.")
          Exit Sub
        End If
        i = 3

        If goGlobals.Mode <> enuMode.DEMO_MODE Then _
          goProcess.ProcessMajor = TL("%1: Loading data for %2...", _
                                      msSymbol, CPeriod.GetDescription(.Periodicity, .Compression, _
                                                                       CPeriod.enuCPeriodDescription.enuRegular))
        i = 4


        '~~ First check the current profile mode before loading
        If goWorld.IsEODProfile Then _
         Call Me.CreateDP_EOD(nIndex) Else Call Me.CreateDP_RT(nIndex)

      End With 'maryPCS(lngPCIndex)

    Catch ex As Exception
      ' i records how far the routine got (1 to 4) for this log line.
      Log("LoadDataByIndex Label: " & i)
      '~~ Notify caller by sending it up
      Throw New CException(ex.Message, ex)
    End Try
  End Sub

  Public Sub UpdateSymbolPriceData(oSymbol As INSSymbol) _
    Implements IOTRTData.UpdateSymbolPriceData
    'Used by symbol quote in OTProcess' CProfileText only

    Const sPROCEDURE_NAME As String = "CRTData:UpdateSymbolPriceData"
    Dim sCODE_LOCATION As String = String.Empty

    Try

      Dim dNow As Date
      Dim i As Integer
      Dim oDP As IOTDP

      ' This runs only when no profile mode is set.
      If Not goWorld.ProfileMode = enuProfileMode.enuInvalid Then Exit Sub

      oDP = Me.DPObject(enuPeriodicity.enuPeriodDaily, 1)
      If oDP Is Nothing Then Exit Sub

      ' Only the daily set with compression 1 is used. Its bar must match the trade date of OT_Now
      ' exactly, or nothing is updated.
      dNow = Me.TP(enuPeriodicity.enuPeriodDaily, 1).MakeTradeDate(goGlobals.OT_Now)

      '~~ This does not need to check all the time related factors
      '   since it is only used for the 'as of' date. If we need
      '   the current values this should go through NS, not the DB
      i = oDP.FindRecordByDate(dNow)
      If i >= 0 Then
        '~~ Reinitialization is required to be able to fire update event
        '   OnSymbolObjectChange in OTProcess instance of CProfileText
        Call oSymbol.Initialize(Me.msSymbol, Me.msCountry, Me.msExchange, _
                                Me.mnSymbolType)

        '~~ Only the daily should have a valid output in the profiles list
        With oSymbol
          ' Fields set between BeginUpdate and EndUpdate reach OnSymbolObjectChange as one update.
          .BeginUpdate()
          .SetDouble("OPEN", oDP.Open(i))
          .SetDouble("HIGH", oDP.High(i))
          .SetDouble("LOW", oDP.Low(i))
          .SetDouble("CLOSE", oDP.Close(i))
          .SetDouble("VOLUME", oDP.Volume(i))

          '~~ Allow for the last record in the DB being the last record
          '   within it
          If i > 0 Then
            ' The previous-close fields come from the bar before i. They are set only where the
            ' symbol defines them, and never for the first bar in the DP.
            If .FieldExists("RT_PREVCLOSE", enuFieldType.enuFieldTypeDouble) Then
              .SetDouble("RT_PREVCLOSE", oDP.Close(i - 1))
            End If
            If .FieldExists("PREVCLOSE", enuFieldType.enuFieldTypeDouble) Then
              .SetDouble("PREVCLOSE", oDP.Close(i - 1))
            End If
          End If
          .EndUpdate()
        End With 'oSymbol
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Sub

  Private Function PCRecord(ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal nMinRecs As Integer) As Integer
    'Creates a periodicity-compression DataBars object
    'Returns the PC index

    Dim i As Integer

    For i = 0 To Me.mnPCCount - 1
      If nPeriodicity = Me.maryPCS(i).Periodicity _
         And nCompression = Me.maryPCS(i).Compression Then
        PCRecord = i
        ' MinRecs of zero or less keeps the existing value of a set that is already registered.
        If nMinRecs > 0 Then _
           Me.maryPCS(i).MinRecs = nMinRecs
        Exit Function
      End If
    Next

    ' The array grows one slot at a time, only when every slot is in use.
    If Me.mnPCCount > UBound(Me.maryPCS) Then _
       ReDim Preserve Me.maryPCS(Me.mnPCCount)

    i = Me.mnPCCount
    Me.mnPCCount += 1

    With Me.maryPCS(i)
      .Periodicity = nPeriodicity
      .Compression = nCompression
      .MinRecs = IIf(nMinRecs > 0, nMinRecs, 350)

      ' Sets that cannot request data count as loaded and current from the start. The others wait
      ' for their first load.
      If Me.AllowRequestData(maryPCS(i).Periodicity) Then
        .DataLoadIsPending = True
        .InitialDataLoaded = False
        .DataOutdated = True
      Else
        .DataLoadIsPending = False
        .InitialDataLoaded = True
        .DataOutdated = False
      End If

      ' 1/1/1900 marks a set that was never saved. RequestIntradayDataByIndex checks for exactly
      ' this value before it resumes from the last save date, so both places must use the same
      ' sentinel.
      .dLastSaved = #1/1/1900#
      .dLastTickNotified = Date.MinValue

      .oDP = New CDP
      Call Me.InitializeDP(.oDP, .Periodicity, .Compression)

      ' InitializeDP above may replace msExchangeAll with the symbol's ExchangeAll, so this
      ' reference must be taken after it. The all-sessions exchange is used only when
      ' mbAllSessions is set and the periodicity value is below 2, which is the same rule
      ' InitializeDP applies to the DP's own reference.
      .oTradePeriodPC = _
       goTradePeriodMgr.GetReference(Me.msSymbol, Me.msCountry, _
                                     TIIf(mbAllSessions _
                                         AndAlso (Me.maryPCS(i).Periodicity < 2) _
                                       , Me.msExchangeAll, Me.msExchange), _
                                     nPeriodicity, _
                                     nCompression, _
                                     enuNSTimeZone.enuTZInvalid, _
                                     Nothing)
    End With

    PCRecord = i
  End Function

  Private Function PCRecordIndex(ByVal nPeriodicity As enuPeriodicity, _
                                 ByVal nCompression As Short) As Integer
    Dim i As Integer

    For i = 0 To Me.mnPCCount - 1
      If nPeriodicity = Me.maryPCS(i).Periodicity _
         And nCompression = Me.maryPCS(i).Compression Then
        PCRecordIndex = i
        Exit Function
      End If
    Next

    ' Unlike PCRecord, this lookup never creates a set, so OnDataChange can test for the daily set
    ' without adding one.
    Return -1
  End Function

  Private Sub InitializeDP(ByVal oDP As CDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Dim oSymbol As INSSymbol = New CSymbol
    Dim dblTickSize As Double
    Dim oCOTCommodity As CCOTCommodityData
    Dim oDPMgr As IOTDPMgr
    Dim oSeasonality As CSeasonalityData

    Try

      oSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)

      '~~ Assign the tick size to the DP object since it is used only
      '   by the ValueToString method of the DP object
      If (mnSymbolType = enuSymbolType.enuSymbolTypeCommodity) _
      Or (mnSymbolType = enuSymbolType.enuSymbolTypeFuture) _
      Or (mnSymbolType = enuSymbolType.enuSymbolTypeStockSpread) _
      Or (mnSymbolType = enuSymbolType.enuSymbolTypeOption) Then
        ' Only these symbol types get a tick size. For all others it stays 0.
        dblTickSize = oSymbol.TickSize
      End If

      ' StrComp returns nonzero when the names differ, and VB reads that as True. With
      ' vbTextCompare, a difference in letter case alone keeps the current name.
      If StrComp(Me.msExchangeAll, oSymbol.ExchangeAll, vbTextCompare) Then Me.msExchangeAll = oSymbol.ExchangeAll
      ' An empty all-sessions exchange falls back to the regular exchange, so later lookups never
      ' get an empty name.
      If (Me.msExchangeAll Is Nothing) OrElse (Me.msExchangeAll.Length = 0) Then Me.msExchangeAll = Me.msExchange

      If (mnSymbolType = enuSymbolType.enuSymbolTypeCommodity) _
      Or (mnSymbolType = enuSymbolType.enuSymbolTypeFuture) Then
        ' COT and seasonality data are looked up only for commodities and futures.
        oCOTCommodity = goCOTData(oSymbol.Commodity, True)
        oSeasonality = goSeasonality(oSymbol.Commodity, True)
      Else
        oCOTCommodity = Nothing
        oSeasonality = Nothing
      End If

      oDPMgr = New CDPMgr

      With oDP
        .Initialize(Me.msSymbol, Me.msCountry, Me.msExchange, Me.mnSymbolType, _
                    dblTickSize, _
                    nPeriodicity, nCompression, _
                    goTradePeriodMgr.GetReference(Me.msSymbol, Me.msCountry, _
                    TIIf(Me.mbAllSessions AndAlso (nPeriodicity < 2), Me.msExchangeAll, Me.msExchange), _
                    nPeriodicity, nCompression, _
                    enuNSTimeZone.enuTZInvalid, _
                    Nothing), _
                    oDPMgr, _
                    oCOTCommodity, oSeasonality)

        'Set profit information based on periodicity settings
        SetProfitData(oDP, oSymbol)

        '~~ Set up option data to allow for calculations
        If Me.mnSymbolType <> enuSymbolType.enuSymbolTypeCommodity Then
          ' Option data is loaded for every symbol type except Commodity.
          .OptionData = goGlobals.goOptionsDataManager.LoadOptionable(Me.msSymbol, Me.msCountry, Me.msExchange, Me.mnSymbolType)
        End If
      End With 'oDP

    Finally
      ' The symbol is disposed even when initialization fails. SetProfitData was given this symbol
      ' and does not dispose it.
      oSymbol.Dispose()
    End Try

    ' Group and Name are set only when initialization succeeded, because an exception leaves the
    ' routine before this point.
    oDP.Group = Me.msGroup
    oDP.Name = Me.msName
  End Sub

  Private Sub SetProfitData(ByVal oDP As CDP, ByVal oSymbol As INSSymbol)
    'Set Profit information based on periodicity settings
    'Routine can execute only after OT Process is fully initialized

    Dim bDisposeSymbol As Boolean
    Dim oProfitData As CProfitData
    Dim oDPMgr As IOTDPMgr

    ' A symbol is created here only when the caller passed none. Only such a locally created
    ' symbol is disposed below.
    If oSymbol Is Nothing Then
      oDPMgr = New CDPMgr
      oSymbol = oDPMgr.GetSymbolObject(oDP)
      bDisposeSymbol = True
    End If

    Try

      oProfitData = New CProfitData
      oProfitData.SetProfitData(oSymbol, oDP)
      oDP.ProfitData = oProfitData

    Finally
      If bDisposeSymbol Then
        oSymbol.Dispose()
      End If
    End Try
  End Sub

#End Region

#Region "IOTDataNotify Implementation"
  Public Sub OnSymbolError(ByVal nErrCode As enuErrorCode)
    Const sPROCEDURE_NAME As String = "CRTData:OnSymbolError"
    Dim sCODE_LOCATION As String = String.Empty

    Dim i As Integer
    Dim oDataNotify As IOTDataNotify

    Try

      If (nErrCode = enuErrorCode.enuErrorBadData) _
      Or (nErrCode = enuErrorCode.enuErrorInvalidSymbol) _
        Then
        ' Only NoDataAvailable and SymbolNotFound disable the symbol. Other error codes change
        ' nothing.
        Me.mbBadSymbol = True

        For i = 0 To Me.mnPCCount - 1
          '~~ Update the requested flags for all PCs (some where updated by NS)
          Me.maryPCS(i).bDataRequested = True

          With Me.maryPCS(i)
            ' SymbolDisabled goes out only for sets that were waiting for data, so views waiting
            ' on them stop waiting. All sets end with the requested flag set and nothing pending.
            If .DataLoadIsPending Then
              .DataLoadIsPending = False

              For Each oDataNotify In Me.mcolNotify
                If Not oDataNotify Is Nothing Then
                  oDataNotify.NotifyChange(Me, enuDataChangedType.enuRTData_StatusChangedPC, .Periodicity, .Compression)
                End If
              Next

            Else
              .DataLoadIsPending = False

            End If
          End With 'maryPCS(i)
        Next

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Sub

  <CLSCompliant(False)> _
  Public Sub OnMultiFieldChange(ByVal lNumFieldChanges As Integer, ByRef pArrFieldChanges() As t_RTFieldChange)
    'Implements the tick streamer

    Const sPROCEDURE_NAME As String = "CRTData:OnMultiFieldChange"
    Dim sCODE_LOCATION As String = String.Empty

    Dim i As Integer
    Dim j As Integer
    Dim nNumTrades As Integer
    Dim adTradeTime() As Date
    Dim afTradePrice() As System.Single
    Dim oDataNotifyTicks As IOTDataNotifyTicks

    Try

      ' The buffers hold one slot per change set and are trimmed to nNumTrades afterwards, so
      ' subscribers see only filled entries. With zero change sets the arrays are empty and nobody
      ' is notified.
      ReDim afTradePrice(lNumFieldChanges - 1)
      ReDim adTradeTime(lNumFieldChanges - 1)

      For i = 0 To lNumFieldChanges - 1
        j = i
        ' The flag is True only for the last change set in the batch.
        Call ProcessTicks(pArrFieldChanges(j).nNumFields, pArrFieldChanges(j).anFields, _
                          pArrFieldChanges(j).aoValues, pArrFieldChanges(j).bCorrection, _
                          i = lNumFieldChanges - 1, nNumTrades, afTradePrice, adTradeTime)
      Next

      If nNumTrades > 0 Then
        ReDim Preserve afTradePrice(nNumTrades - 1)
        ReDim Preserve adTradeTime(nNumTrades - 1)

        For Each oDataNotifyTicks In Me.mcolNotifyTicks
          If Not oDataNotifyTicks Is Nothing Then
            Call oDataNotifyTicks.NotifyTrades(Me, afTradePrice, adTradeTime)
          End If
        Next oDataNotifyTicks

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Sub

  Public Sub OnFieldChange(ByVal nNumFields As Integer, ByRef narrFields() As enuField, ByRef varrValues() As Object, ByVal bCorrection As Boolean)
    'Implements the tick streamer

    Const sPROCEDURE_NAME As String = "CRTData:OnFieldChange"
    Dim sCODE_LOCATION As String = String.Empty

    Dim nNumTrades As Integer
    Dim adTradeTime() As Date
    Dim afTradePrice() As System.Single
    Dim oDataNotifyTicks As IOTDataNotifyTicks

    Try

      ' A single change set is always the last one, so one slot is enough and no trimming is
      ' needed.
      ReDim afTradePrice(0)
      ReDim adTradeTime(0)
      Call ProcessTicks(nNumFields, narrFields, varrValues, bCorrection, True, nNumTrades, afTradePrice, adTradeTime)

      If nNumTrades > 0 Then

        For Each oDataNotifyTicks In Me.mcolNotifyTicks
          If Not oDataNotifyTicks Is Nothing Then
            Call oDataNotifyTicks.NotifyTrades(Me, afTradePrice, adTradeTime)
          End If
        Next oDataNotifyTicks

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Sub

  Public Sub OnDataChange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                          ByVal nNumRecs As Integer, ByRef adDateTime() As Date, _
                          ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
                          ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
                          ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    Const sPROCEDURE_NAME As String = "CRTData:OnDataChange"
    Dim sCODE_LOCATION As String = String.Empty

    Dim lngPCIndex As Integer
    Dim lngValidRecsInDP As Integer
    Dim lngNumDPRecs As Integer

    Try

      ' Corrections are ignored here. No bars are stored, no net change is computed and no view is
      ' notified.
      If bCorrection Then Exit Sub
      ' Passing -1 creates the set if it is unknown and keeps the MinRecs of an existing one.
      lngPCIndex = PCRecord(nPeriodicity, nCompression, -1)

      If nNumRecs > 0 Then
        'Chop off the old DP records that have been already updated
        'in order to reuse the old ones and avoid many new records
        '   that do not add any value (no changes).

        'Validate the DP object from the new DateTime to the end
        lngValidRecsInDP = ValidateDP(lngPCIndex, nNumRecs, adDateTime(0))

        'Adjust bars data for splits and dividends
        Call AdjustDPDataWithPriceModifier(False, 0, nNumRecs, afOpen, afHigh, afLow, afClose)

        ' The dates are validated against the first new bar before the prices are adjusted. Only
        ' the adjusted values are stored.
        lngNumDPRecs = UpdateDPWithBars(lngPCIndex, nNumRecs, lngValidRecsInDP, adDateTime, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

        ' The set is saved only when the DP holds more than one record. Otherwise it is flagged so
        ' the save is still owed.
        If lngNumDPRecs > 1 Then
          'Save to MarketBars only if notified from MarketBars.
          With Me.maryPCS(lngPCIndex)
            Call SaveDP(.oDP, .Periodicity, .Compression, .MinRecs)
            .bDataSavedUpToDate = True
          End With
        Else
          Me.maryPCS(lngPCIndex).bDataSavedUpToDate = False
        End If

      End If

      '~~ Calculate net change
      '   Done here since some symbols do not have
      '   intraday data yet (it always arrives later)
      If PCRecordIndex(enuPeriodicity.enuPeriodDaily, 1) >= 0 Then _
            CUtility.CalculateNetChange(Me.GetNetChangeDP(), -1, Me.mfFieldNet, Me.mfFieldNetPct)

      'Trigger a data change to the views through the IOTDataNotify interface
      If (nNumRecs > 0 And lngNumDPRecs >= 0) Or bEndOfData Then NotifyForHistoricalUpdates(lngPCIndex, bEndOfData)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, _
                                                     sCODE_LOCATION)
      LogError(ex, Err.Number, Err.Description, _
               ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
               sCODE_LOCATION, False)
    End Try
  End Sub


  Private Function IsBadTick(ByVal dTimestamp As Date, ByVal fOrigValue As Double, ByVal fNewValue As Double, ByVal nField As enuField) As Boolean
    'This mechanism replicates OTLiveX own logic to discard in the app
    '   what it already discards internally (but this does not decrease
    '   execution time of the unavoidable network layer)
    'The existing timestamp is discarded when
    '     -- The increase/decrease, in any field, is above 10%

    Dim sReport As String = ""

    ' A zero original value is never rejected, because 10% of zero would flag every change.
    If fOrigValue = 0 Then Return False

    ' The zero date means no trade time has been recorded yet, and then the age check is skipped.
    ' A tick 5 or more minutes after the recorded trade time is accepted whatever its size.
    If mdFieldTradeTime <> #12:00:00 AM# Then
      If dTimestamp.Subtract(mdFieldTradeTime).TotalMinutes >= 5 Then Return False
    End If

    ' The threshold is 10% of the original value. With an original of 100, a new value of 111 is
    ' bad (difference 11 > 10) and 109 is accepted.
    If Math.Abs(fOrigValue - fNewValue) > Math.Abs(fOrigValue * 0.1) Then
      sReport = Now.ToString & " - Bad tick received for "
      Select Case nField
        Case enuField.enuFieldOpen : sReport += "Open - "
        Case enuField.enuFieldHigh : sReport += "High - "
        Case enuField.enuFieldLow : sReport += "Low - "
        Case enuField.enuFieldLast : sReport += "Last Price - "
        Case enuField.enuFieldClose : sReport += "Close Price - "
        Case Else : sReport &= "Unknown {" & nField.ToString & "} - "
      End Select
      sReport &= "Original Timestamp - " & mdFieldTradeTime.ToString
      sReport &= ", Original Value - " & fOrigValue.ToString
      sReport &= ", Streamed Timestamp - " & dTimestamp.ToString
      sReport &= ", Streamed Value - " & fNewValue.ToString
      Trace.WriteLine(sReport)
      Return True
    End If

  End Function
#End Region

End Class
