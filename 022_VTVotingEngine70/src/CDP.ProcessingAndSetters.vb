' Keeps a symbol's bars as parallel arrays of date, open, high, low, close, volume, open interest
' and TBO, indexed by record and bounded by mlNumRec, and reads or replaces them under the shared
' moDataLock reader/writer lock. Raw bars arrive through SetPriceArr, SetPrice and SetDate.
' ProcessDP then assigns dates and TBO through the trade-period object, drops rejected or
' out-of-order bars, and ends with UpdateCalculations, which runs every attached calculation in
' order. Copy and CopyLastNumRec build a new CDP from a leading or trailing slice of the arrays
' and fill it through the same setters. Most members route errors through a FilterNativeException
' filter whose trace text is appended to the logged stack.
#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.Threading
Imports VTBase70
Imports VTBase70.modOTError
Imports VTBase70.modWorkStation
Imports VTUtility70.CPeriod
Imports VTUtility70.modUtilityMain

#End Region 'Imports

Partial Public Class CDP
    Inherits VTBase70.COTDPBase

#Region " Class Variables "

#End Region 'Class Variables

  ''' <summary>
  ''' Runs the whole pipeline from lStartRec under one writer lock. It can rebuild dates and TBO,
  ''' can remove bad bars, and always refreshes calculations. A rejected date turns on validation
  ''' even when bValidate was False, so the emptied slot is removed. CalculateOHLC and
  ''' UpdateCalculations take the same writer lock again while this method holds it.
  ''' </summary>
  Public Overrides Sub ProcessDP(bCalcTBO As Boolean, bValidate As Boolean, lStartRec As Integer, bTraceData As Boolean)

    Dim sTraceError As String = String.Empty

    Try

      Dim j As Integer
      Dim nTBO As Integer
      Dim dDate As Date

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        ' Set before any change, so the series counts as modified even if a later step fails.
        mbDirty = True

        ' A negative start is treated as a full pass from the first bar.
        If lStartRec < 0 Then lStartRec = 0

        ' Allocated at the current count only when absent, for example after SetPriceArr cleared
        ' it. An existing array is kept, so its stored values seed the loop below.
        If malTBO Is Nothing Then ReDim malTBO(mlNumRec - 1)

        If bCalcTBO Then
          ' Each bar's TBO is seeded from the previous bar's stored TBO, or from 0 for the first
          ' bar because nTBO starts at 0. A pass that starts mid-series therefore continues from
          ' the TBO already stored at lStartRec - 1.
          For j = lStartRec To mlNumRec - 1
            'Set the TBO info...
            If j > 0 Then nTBO = malTBO(j - 1)
            ' When ValidateDate accepts, it returns a possibly adjusted date and the bar's TBO
            ' through dDate and nTBO. On rejection the bar keeps its old TBO, and that value seeds
            ' the next bar.
            If moTradePeriodPC.ValidateDate(madDate(j), j, dDate, nTBO) Then
              madDate(j) = dDate
              malTBO(j) = nTBO
            Else
              If bTraceData Then
                Log("ProcessDP: " & msSymbol & Format$(mnPeriodicity) & "/" & Format$(mnCompression) &
                    ", Received out of session/invalid date (" & Format$(madDate(j)) & ")")
              End If
              ' Rejected bars get an empty date (DateTime.MinValue) instead of being removed at
              ' once, which keeps indexes stable during this loop. Forcing bValidate makes the
              ' pass below remove them.
              bValidate = True
              'UPGRADE_WARNING: Couldn't resolve default property of object madDate(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
              madDate(j) = Nothing
            End If
          Next j

          ' Measured over every bar, including bars just emptied, before any are removed.
          CalculateOHLC()
        End If

        ' First strips empty-dated bars at lStartRec. For time-based periodicities it then drops
        ' bars that are out of time order, and finally filters and trims the arrays.
        If bValidate Then
          'get rid of the records that have no date (i.e. non-trading days) at the front.
          While mlNumRec > lStartRec
            ' Removes empty-dated bars at lStartRec one at a time. Each removal shifts every
            ' later bar down one slot and lowers mlNumRec.
            If madDate(lStartRec) <> DateTime.MinValue Then Exit While
            'UPGRADE_WARNING: Couldn't resolve default property of object madDate(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            For j = lStartRec To mlNumRec - 2
              ' All eight arrays must shift together; leaving one out would misalign that series
              ' against its dates.
              madDate(j) = madDate(j + 1)
              mafOpen(j) = mafOpen(j + 1)
              mafHigh(j) = mafHigh(j + 1)
              mafLow(j) = mafLow(j + 1)
              mafClose(j) = mafClose(j + 1)
              mafVolume(j) = mafVolume(j + 1)
              malTBO(j) = malTBO(j + 1)
              mafOpenInt(j) = mafOpenInt(j + 1)
            Next j
            mlNumRec -= 1
          End While 'mlNumRec > lStartRec

          'also, go get rid of all other out-of-session values.
          j = IIf(lStartRec > 0, lStartRec, 1)
          ' The scan starts at lStartRec, or at 1 on a full pass, because each bar is compared
          ' with the one before it. Any bar not strictly later than its predecessor is removed,
          ' which also catches empty dates left inside the range. Example: 9:00, 9:05, 9:05, 9:03,
          ' 9:10 loses the second 9:05 and then 9:03, leaving 9:00, 9:05, 9:10.
          If IsTimeBased(mnPeriodicity) Then
            While j < mlNumRec
              'UPGRADE_WARNING: Couldn't resolve default property of object madDate(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
              If madDate(j) <= madDate(j - 1) Then
                ' nTBO is reused here as a shift index; its TBO value is no longer needed at this
                ' point.
                For nTBO = j To mlNumRec - 2
                  madDate(nTBO) = madDate(nTBO + 1)
                  mafOpen(nTBO) = mafOpen(nTBO + 1)
                  mafHigh(nTBO) = mafHigh(nTBO + 1)
                  mafLow(nTBO) = mafLow(nTBO + 1)
                  mafClose(nTBO) = mafClose(nTBO + 1)
                  mafVolume(nTBO) = mafVolume(nTBO + 1)
                  malTBO(nTBO) = malTBO(nTBO + 1)
                  mafOpenInt(nTBO) = mafOpenInt(nTBO + 1)
                Next
                mlNumRec -= 1
                ' Cancels the increment below, so the bar just moved into slot j is checked
                ' against the same predecessor.
                j -= 1
              End If
              j = j + 1
            End While
          End If

          ' Runs after both removal passes, so it sees the compacted count.
          FilterData(lStartRec)

          'be efficient with our array memory
          ResizeArrays(True, mlNumRec)

        End If

        ' Runs whether or not the earlier steps ran. A call with both flags False only refreshes
        ' the calculations from lStartRec.
        UpdateCalculations(lStartRec)

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

  ''' <summary>
  ''' Decides whether the series carries distinct OHLC values. Bars whose open, high, low and close
  ''' are all equal count as flat, and mbOHLC becomes True only when fewer than 95% of bars are
  ''' flat. Example: 100 bars with 96 flat gives 0.96, so False; with 10 flat it gives 0.10, so
  ''' True.
  ''' </summary>
  Private Sub CalculateOHLC()

    moDataLock.AcquireWriterLock(TIMEOUT)
    Try

      Dim j As Integer
      Dim nOHLC As Integer

      For j = 0 To mlNumRec - 1
        'UPGRADE_WARNING: Couldn't resolve default property of object mafOpen(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object mafHigh(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object mafLow(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object mafClose(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If mafOpen(j) = mafHigh(j) AndAlso mafOpen(j) = mafLow(j) AndAlso mafOpen(j) = mafClose(j) Then
          nOHLC += 1
        End If
      Next j

      ' With integer operands, / divides as Double. With no records, 0/0 is NaN, which compares
      ' False, so mbOHLC ends False.
      mbOHLC = ((nOHLC / mlNumRec) < 0.95)

      mbOHLCCalculated = True

    Finally
      moDataLock.ReleaseWriterLock()
    End Try

  End Sub

  ''' <summary>
  ''' Full copy. The reader lock keeps writers out, so mlNumRec cannot change between reading it
  ''' here and the overload's own copy.
  ''' </summary>
  Public Overrides Function Copy() As IOTDP

    Dim sTraceError As String = String.Empty

    Try
      moDataLock.AcquireReaderLock(TIMEOUT)
      Try
        Return Copy(mlNumRec)
      Finally
        moDataLock.ReleaseReaderLock()
      End Try
    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Function

  ''' <summary>
  ''' Builds a CDP with the same symbol settings and the first nNumRec bars, clamped to mlNumRec, in
  ''' newly allocated arrays. Later edits to either series' price arrays do not reach the other. If
  ''' the error filter catches an exception, the result stays Nothing.
  ''' </summary>
  Public Overrides Function Copy(ByVal nNumRec As Integer) As IOTDP
    Dim sTraceError As String = String.Empty
    Copy = Nothing
    Try


      Dim oCopy As CDP
      'UPGRADE_WARNING: Lower bound of array adDate was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-50F7-479E-89A6-B48D263ADD7E"'
      Dim adDate() As Date
      Dim afClose() As Single
      Dim afOpen() As Single
      Dim afHigh() As Single
      Dim afLow() As Single
      Dim afVolume() As Single
      Dim afOpenInt() As Single
      Dim afRatio() As Single
      Dim alTBO() As Integer


      oCopy = New CDP
      moDataLock.AcquireReaderLock(TIMEOUT)
      Try
        oCopy.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, mnPeriodicity, mnCompression, moTradePeriodPC, moDPMgr, moCOTCmdtyData, moSeasonalityData)
        oCopy.InitialSize = mnInitialSize
        oCopy.ProfitData = moProfitData

        'Do our arrays.Copy...
        If nNumRec > mlNumRec Then nNumRec = mlNumRec

        ' ReDim to nNumRec - 1 gives exactly nNumRec slots; with nNumRec = 0 the arrays are empty.
        ReDim adDate(nNumRec - 1)
        ReDim alTBO(nNumRec - 1)
        ReDim afOpen(nNumRec - 1)
        ReDim afHigh(nNumRec - 1)
        ReDim afLow(nNumRec - 1)
        ReDim afClose(nNumRec - 1)
        ReDim afVolume(nNumRec - 1)
        ReDim afOpenInt(nNumRec - 1)
        ReDim afRatio(nNumRec - 1)

        ' If any source array is missing, none are copied, and the copy gets default-valued arrays
        ' of the requested length.
        If Not madDate Is Nothing AndAlso Not malTBO Is Nothing AndAlso Not mafOpen Is Nothing AndAlso
        Not mafHigh Is Nothing AndAlso Not mafLow Is Nothing AndAlso Not mafClose Is Nothing AndAlso
        Not mafVolume Is Nothing AndAlso Not mafOpenInt Is Nothing Then

          Array.Copy(madDate, adDate, nNumRec) 'nNumRec are date values inclusive of dummy cells
          Array.Copy(malTBO, alTBO, nNumRec)
          Array.Copy(mafOpen, afOpen, nNumRec)
          Array.Copy(mafHigh, afHigh, nNumRec)
          Array.Copy(mafLow, afLow, nNumRec)
          Array.Copy(mafClose, afClose, nNumRec)
          Array.Copy(mafVolume, afVolume, nNumRec)
          Array.Copy(mafOpenInt, afOpenInt, nNumRec)

        End If

        ' Basket-index and pair-trader series also pass on their two leg series, right-edge
        ' weights, pair flag, spread operator and per-bar ratios. Ratios are copied only when
        ' present.
        If mnSymbolType = enuSymbolType.enuSymbolTypeBasketIndex OrElse mnSymbolType = enuSymbolType.enuSymbolTypePairTrader Then
          oCopy.PairDP1 = moDp1
          oCopy.PairDP2 = moDP2
          oCopy.RightEdgePairWeight1 = mfPairWt1
          oCopy.RightEdgePairWeight2 = mfPairWt2
          oCopy.IsPairTrader = mbPairTrader
          oCopy.SpreadOperation = mnSpreadoperator
          If Not mafRatios Is Nothing Then
            Array.Copy(mafRatios, afRatio, nNumRec)
            oCopy.SetArrPairRatio(afRatio)
          End If
        End If

      Finally
        ' The copy is filled after this release, so the source stays locked only while its arrays
        ' are read.
        moDataLock.ReleaseReaderLock()
      End Try
      ' SetPriceArr clears the copy's TBO array, so SetArrTBO must follow it.
      ' UpdateCalculations(0) then runs the copy's calculations over all of its bars.
      oCopy.SetPriceArr(nNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
      oCopy.SetArrTBO(alTBO)
      oCopy.UpdateCalculations(0)
      Copy = oCopy


    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Function

  ''' <summary>
  ''' Works like Copy(nNumRec) but takes the last nNumRec bars and carries no pair settings.
  ''' Example: with 500 bars and nNumRec = 100, source bars 400 to 499 become the copy's bars 0 to
  ''' 99.
  ''' </summary>
  Public Function CopyLastNumRec(ByVal nNumRec As Integer) As IOTDP
    Dim sTraceError As String = String.Empty
    CopyLastNumRec = Nothing
    Try

      Dim oCopy As CDP
      'UPGRADE_WARNING: Lower bound of array adDate was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-50F7-479E-89A6-B48D263ADD7E"'
      Dim adDate() As Date
      Dim afClose() As Single
      Dim afOpen() As Single
      Dim afHigh() As Single
      Dim afLow() As Single
      Dim afVolume() As Single
      Dim afOpenInt() As Single
      Dim alTBO() As Integer


      oCopy = New CDP
      moDataLock.AcquireReaderLock(TIMEOUT)
      Try
        oCopy.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, mnPeriodicity, mnCompression, moTradePeriodPC, moDPMgr, moCOTCmdtyData, moSeasonalityData)
        oCopy.InitialSize = mnInitialSize
        oCopy.ProfitData = moProfitData

        'Do our arrays.Copy...
        If nNumRec > mlNumRec Then nNumRec = mlNumRec

        ReDim adDate(nNumRec - 1)
        ReDim alTBO(nNumRec - 1)
        ReDim afOpen(nNumRec - 1)
        ReDim afHigh(nNumRec - 1)
        ReDim afLow(nNumRec - 1)
        ReDim afClose(nNumRec - 1)
        ReDim afVolume(nNumRec - 1)
        ReDim afOpenInt(nNumRec - 1)

        If Not madDate Is Nothing AndAlso Not malTBO Is Nothing AndAlso Not mafOpen Is Nothing AndAlso
        Not mafHigh Is Nothing AndAlso Not mafLow Is Nothing AndAlso Not mafClose Is Nothing AndAlso
        Not mafVolume Is Nothing AndAlso Not mafOpenInt Is Nothing Then

          ' After the clamp, the start offset mlNumRec - nNumRec is at least 0 for any nNumRec
          ' from 0 to mlNumRec.
          Array.Copy(madDate, mlNumRec - nNumRec, adDate, 0, nNumRec) 'nNumRec are date values inclusive of dummy cells
          Array.Copy(malTBO, mlNumRec - nNumRec, alTBO, 0, nNumRec)
          Array.Copy(mafOpen, mlNumRec - nNumRec, afOpen, 0, nNumRec)
          Array.Copy(mafHigh, mlNumRec - nNumRec, afHigh, 0, nNumRec)
          Array.Copy(mafLow, mlNumRec - nNumRec, afLow, 0, nNumRec)
          Array.Copy(mafClose, mlNumRec - nNumRec, afClose, 0, nNumRec)
          Array.Copy(mafVolume, mlNumRec - nNumRec, afVolume, 0, nNumRec)
          Array.Copy(mafOpenInt, mlNumRec - nNumRec, afOpenInt, 0, nNumRec)

        End If

      Finally
        moDataLock.ReleaseReaderLock()
      End Try

      ' Same fill order as Copy: price arrays first, then TBO, then calculations.
      oCopy.SetPriceArr(nNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
      oCopy.SetArrTBO(alTBO)
      oCopy.UpdateCalculations(0)
      CopyLastNumRec = oCopy

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Function

  ''' <summary>
  ''' Returns the stored moCOTCmdtyData reference, which SetCOTCmdtyData sets and Copy passes to the
  ''' copy's Initialize.
  ''' </summary>
  Public Overrides Function COTCmdtyData() As CCOTCommodityDataBase
    Dim sTraceError As String = String.Empty
    COTCmdtyData = Nothing
    Try
      COTCmdtyData = moCOTCmdtyData
    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Function

  ''' <summary>
  ''' Replaces the reference without taking the data lock, unlike the array setters.
  ''' </summary>
  Public Sub SetCOTCmdtyData(ByVal oData As CCOTCommodityDataBase)
    Dim sTraceError As String = String.Empty
    Try
      moCOTCmdtyData = oData
    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try
  End Sub

  ''' <summary>
  ''' Removes by UniqueID under the writer lock, so removal cannot interleave with
  ''' UpdateCalculations walking the collection.
  ''' </summary>
  Public Overrides Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)

    Dim sTraceError As String = String.Empty

    Try

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        mcolCalculations.Remove(oCalculation.UniqueID)

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

  Public Overrides Function SeasonalityData() As CSeasonalityBase
    Dim sTraceError As String = String.Empty
    SeasonalityData = Nothing
    Try
      SeasonalityData = moSeasonalityData
    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Function

  ''' <summary>
  ''' Stored without taking the data lock; Copy passes this object to the copy's Initialize.
  ''' </summary>
  Public Sub SetSeasonalityData(ByVal oData As IOTSeasonalityData)
    Dim sTraceError As String = String.Empty
    Try
      'UPGRADE_WARNING: Couldn't resolve default property of object oData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
      moSeasonalityData = oData
    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try
  End Sub

  ''' <summary>
  ''' Stores the caller's array itself, since array assignment copies the reference. Changes the
  ''' caller makes afterwards show here, and Copy hands over its freshly built array this way.
  ''' </summary>
  Public Overrides Sub SetArrTBO(ByRef alTBO() As Integer)

    Dim sTraceError As String = String.Empty

    Try
      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        malTBO = alTBO
        mbDirty = True

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

  ''' <summary>
  ''' Writes one date without any session or order check. ProcessDP with bCalcTBO or bValidate is
  ''' what adjusts dates and removes bad ones.
  ''' </summary>
  Public Overrides Sub SetDate(nRec As Integer, ByRef dDate As Date)

    Dim sTraceError As String = String.Empty

    Try
      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        'UPGRADE_WARNING: Couldn't resolve default property of object madDate(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        madDate(nRec) = dDate
        mbDirty = True

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

  ''' <summary>
  ''' When shrinking, mlNumRec is lowered before ResizeArrays, so the count never exceeds the
  ''' arrays' new length during the resize. When growing, mlNumRec is raised only after the arrays
  ''' are resized.
  ''' </summary>
  Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)

    Dim sTraceError As String = String.Empty

    Try

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        If lNumRec < mlNumRec Then mlNumRec = lNumRec
        ResizeArrays(True, lNumRec)

        mlNumRec = lNumRec

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

  ''' <summary>
  ''' Writes one bar's prices, volume and open interest, leaving its date and TBO unchanged. nRec
  ''' must already lie within the arrays.
  ''' </summary>
  Public Overrides Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Dim sTraceError As String = String.Empty
    Try

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        'UPGRADE_WARNING: Couldn't resolve default property of object mafOpenInt(nRec). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object fOpenInt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafOpenInt(nRec) = fOpenInt
        'UPGRADE_WARNING: Couldn't resolve default property of object mafHigh(nRec). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object fHigh. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafHigh(nRec) = fHigh
        'UPGRADE_WARNING: Couldn't resolve default property of object mafOpen(nRec). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object fOpen. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafOpen(nRec) = fOpen

        'UPGRADE_WARNING: Couldn't resolve default property of object mafLow(nRec). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object fLow. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafLow(nRec) = fLow

        'UPGRADE_WARNING: Couldn't resolve default property of object mafClose(nRec). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object fClose. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafClose(nRec) = fClose
        'UPGRADE_WARNING: Couldn't resolve default property of object mafVolume(nRec). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object fVolume. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafVolume(nRec) = fVolume

        mbDirty = True

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adopts the caller's arrays by reference as the new series and sets the count to lNumRec. The
  ''' TBO array is dropped, so either ProcessDP reallocates it or the caller supplies one through
  ''' SetArrTBO afterwards.
  ''' </summary>
  Public Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)

    Dim sTraceError As String = String.Empty

    Try
      ' Nothing arrays are accepted only with a zero or negative count.
      If lNumRec > 0 Then
        If afOpen Is Nothing Or afHigh Is Nothing Or afLow Is Nothing Or afClose Is Nothing Or afVolume Is Nothing Or adDate Is Nothing Or afOpenInt Is Nothing Then
          Throw New ArgumentException("SetPriceArr: arrays cannot be Nothing!")
        End If
      End If

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        If lNumRec < mlNumRec Then mlNumRec = lNumRec

        'UPGRADE_WARNING: Couldn't resolve default property of object afClose(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafClose = afClose
        'UPGRADE_WARNING: Couldn't resolve default property of object afOpen(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafOpen = afOpen
        'UPGRADE_WARNING: Couldn't resolve default property of object afHigh(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafHigh = afHigh
        'UPGRADE_WARNING: Couldn't resolve default property of object afLow(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafLow = afLow
        'UPGRADE_WARNING: Couldn't resolve default property of object afVolume(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafVolume = afVolume
        'UPGRADE_WARNING: Couldn't resolve default property of object adDate(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        madDate = adDate
        'UPGRADE_WARNING: Couldn't resolve default property of object afOpenInt(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mafOpenInt = afOpenInt

        malTBO = Nothing
        mlNumRec = lNumRec
        mbDirty = True

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

  Public Overrides ReadOnly Property Symbol() As String
    Get

      Dim sTraceError As String = String.Empty

      Symbol = Nothing

      Try

        Symbol = msSymbol


      Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
        LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
      End Try


    End Get
  End Property

  Public Overrides ReadOnly Property SymbolType() As enuSymbolType
    Get

      Dim sTraceError As String = String.Empty

      SymbolType = Nothing

      Try

        SymbolType = mnSymbolType


      Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
        LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
      End Try

    End Get
  End Property

  ''' <summary>
  ''' Reads under the reader lock. The setter has no Catch, so an index outside malTBO, or a missing
  ''' array, raises to the caller.
  ''' </summary>
  Public Overrides Property TBO(nRec As Integer) As Integer
    Get
      TBO = Nothing
      Dim sTraceError As String = String.Empty
      Try

        moDataLock.AcquireReaderLock(TIMEOUT)
        Try

          TBO = malTBO(nRec)

        Finally
          moDataLock.ReleaseReaderLock()
        End Try
      Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
        LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
      End Try

    End Get
    Set(ByVal Value As Integer)

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        malTBO(nRec) = Value
        mbDirty = True

      Finally
        moDataLock.ReleaseWriterLock()
      End Try


    End Set
  End Property

  Public Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    Get
      Dim sTraceError As String = String.Empty
      TradePeriodPC = Nothing
      Try
        TradePeriodPC = moTradePeriodPC
      Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
        LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
      End Try

    End Get
  End Property

  ''' <summary>
  ''' Runs each attached calculation with this series and lStartRec under the writer lock. It then
  ''' passes the symbol and the last close to the options data manager's Sort.
  ''' </summary>
  Public Overrides Sub UpdateCalculations(lStartRec As Integer)

    Dim sTraceError As String = String.Empty
    Dim oCalculation As CCalculationsBase
    Dim osl As SortedList

    Try

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try

        osl = New SortedList

        'Sort the update by calculations' UpdateOrder so Forecasting's stdev calcs runs after ATR's
        For i As Integer = 0 To mcolCalculations.Count - 1
          oCalculation = mcolCalculations.GetByIndex(i)
          ' Keys are strings built from UpdateOrder and UniqueID, so calculations run in the text
          ' order of those keys. The UniqueID suffix keeps keys distinct when two calculations
          ' share an UpdateOrder, since SortedList.Add rejects duplicates.
          osl.Add(oCalculation.UpdateOrder & "_" & oCalculation.UniqueID, oCalculation)
        Next

        For Each oCalculation In osl.Values
          oCalculation.Calculate(Me, lStartRec)
        Next

        ' Skipped for an empty series, where Close(NumRec - 1) would have no bar to read.
        If NumRec > 0 Then
          goGlobals.goOptionsDataManager.Sort(Symbol, Close(NumRec - 1), Nothing, True)
        End If

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTraceError)
      LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceError, False)
    End Try

  End Sub

End Class
