Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError

''' <summary>
''' The members of the data package that its bases declare and the other pieces leave out: record
''' lookups, array sizing and filtering, pair prices, spread data packages, reductions, tick and bar
''' merging, and Dispose.
''' </summary>
Partial Public Class CDP
    Inherits VTBase70.COTDPBase

#Region " Identity "

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public Property Group() As String
        Get
            Return msGroup
        End Get
        Set(ByVal Value As String)
            msGroup = Value
        End Set
    End Property

    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
    End Sub

    Public Overrides Function GetSymbolObject() As INSSymbol
        Dim sNativeInfo As String = String.Empty
        Try
            If Not moDPMgr Is Nothing Then Return moDPMgr.GetSymbolObject(Me)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return Nothing
    End Function

    Public Overrides Function GetDPMgr() As IOTDPMgr
        Return moDPMgr
    End Function

#End Region

#Region " Record lookups "

    ''' <summary>
    ''' The record dated dDate, else the last one dated before it; -1 when dDate precedes the
    ''' first record or there is none.
    ''' </summary>
    Private Function FindDate(ByVal dDate As Date) As Integer
        moDataLock.AcquireReaderLock(TIMEOUT)
        Try
            If madDate Is Nothing OrElse mlNumRec = 0 Then Return -1
            Dim nIndex As Integer = Array.BinarySearch(madDate, 0, mlNumRec, dDate)
            If nIndex < 0 Then nIndex = (Not nIndex) - 1
            Return nIndex
        Finally
            moDataLock.ReleaseReaderLock()
        End Try
    End Function

    ''' <summary>
    ''' The record of lTBO, else the last one before it; -1 when lTBO precedes the first record.
    ''' </summary>
    Private Function FindTBO(ByVal lTBO As Integer) As Integer
        moDataLock.AcquireReaderLock(TIMEOUT)
        Try
            If malTBO Is Nothing OrElse mlNumRec = 0 Then Return -1
            Dim nIndex As Integer = Array.BinarySearch(malTBO, 0, Math.Min(mlNumRec, malTBO.Length), lTBO)
            If nIndex < 0 Then nIndex = (Not nIndex) - 1
            Return nIndex
        Finally
            moDataLock.ReleaseReaderLock()
        End Try
    End Function

    ''' <summary>
    ''' The last peak (a high above both neighbours' highs), valley (a low below both neighbours'
    ''' lows) or either, at or before dMarketDate; -1 when there is none.
    ''' </summary>
    Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
        Dim nRec As Integer = FindDate(dMarketDate)

        moDataLock.AcquireReaderLock(TIMEOUT)
        Try
            ' A pivot needs the bar after it, so the newest bar can't be one.
            If nRec >= mlNumRec - 1 Then nRec = mlNumRec - 2
            For j As Integer = nRec To 1 Step -1
                Dim bPeak As Boolean = mafHigh(j) > mafHigh(j - 1) AndAlso mafHigh(j) > mafHigh(j + 1)
                Dim bValley As Boolean = mafLow(j) < mafLow(j - 1) AndAlso mafLow(j) < mafLow(j + 1)
                Select Case nPivotPointType
                    Case enuPivotPointType.enuPeak
                        If bPeak Then Return j
                    Case enuPivotPointType.enuValley
                        If bValley Then Return j
                    Case Else
                        If bPeak OrElse bValley Then Return j
                End Select
            Next j
        Finally
            moDataLock.ReleaseReaderLock()
        End Try
        Return -1
    End Function

#End Region

#Region " Arrays "

    ''' <summary>
    ''' Sizes every bar array to nSize records; bPreserve keeps the records that fit.
    ''' </summary>
    Private Sub ResizeArrays(ByVal bPreserve As Boolean, ByVal nSize As Integer)
        If nSize < 0 Then nSize = 0
        If bPreserve Then
            ReDim Preserve mafOpen(nSize - 1), mafHigh(nSize - 1), mafLow(nSize - 1), mafClose(nSize - 1)
            ReDim Preserve mafVolume(nSize - 1), madDate(nSize - 1), mafOpenInt(nSize - 1), malTBO(nSize - 1)
        Else
            ReDim mafOpen(nSize - 1), mafHigh(nSize - 1), mafLow(nSize - 1), mafClose(nSize - 1)
            ReDim mafVolume(nSize - 1), madDate(nSize - 1), mafOpenInt(nSize - 1), malTBO(nSize - 1)
        End If
    End Sub

    ''' <summary>
    ''' Bad ticks: from lStartRec on, a high or low farther than RANGELIMIT (a fraction) from the
    ''' previous close is pulled back to the bar's open or close. The program's settings can turn
    ''' the filter off.
    ''' </summary>
    Private Sub FilterData(ByVal lStartRec As Integer)
        If Not VTUtility70.modUtilityMain.goGlobals Is Nothing Then
            If VTUtility70.modUtilityMain.goGlobals.BypassDataFilter OrElse VTUtility70.modUtilityMain.goGlobals.BadTicksFilter = enuBadTicksFilter.enuNone Then Exit Sub
        End If

        For j As Integer = Math.Max(lStartRec, 1) To mlNumRec - 1
            Dim fPrevClose As Single = mafClose(j - 1)
            If fPrevClose > 0 Then
                If mafHigh(j) > fPrevClose * (1 + RANGELIMIT) Then mafHigh(j) = Math.Max(mafOpen(j), mafClose(j))
                If mafLow(j) < fPrevClose * (1 - RANGELIMIT) Then mafLow(j) = Math.Min(mafOpen(j), mafClose(j))
            End If
        Next j
    End Sub

    Public Overrides Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            For j As Integer = 0 To mlNumRec - 1
                mafOpen(j) *= fPriceModifier
                mafHigh(j) *= fPriceModifier
                mafLow(j) *= fPriceModifier
                mafClose(j) *= fPriceModifier
            Next j
            mbDirty = True
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Drops the records dated after dEndDate; True when any was dropped.
    ''' </summary>
    Public Overrides Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
        Dim nLast As Integer = FindDate(dEndDate)

        If nLast >= mlNumRec - 1 Then Return False
        SetNumRec(nLast + 1)
        Return True
    End Function

    ''' <summary>
    ''' Drops the records dated before dStartDate; True when any was dropped.
    ''' </summary>
    Public Overrides Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
        Dim nFirst As Integer = FindDate(dStartDate)

        If nFirst >= 0 AndAlso madDate(nFirst) < dStartDate Then nFirst += 1
        If nFirst <= 0 Then Return False
        DropOldest(nFirst)
        Return True
    End Function

    ''' <summary>
    ''' Keeps the newest nMinRecs records; True when older ones were dropped.
    ''' </summary>
    Public Function ReduceData(ByVal nMinRecs As Integer) As Boolean
        If nMinRecs <= 0 OrElse mlNumRec <= nMinRecs Then Return False
        DropOldest(mlNumRec - nMinRecs)
        Return True
    End Function

    Private Sub DropOldest(ByVal nCount As Integer)
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            Dim nKeep As Integer = mlNumRec - nCount
            Array.Copy(mafOpen, nCount, mafOpen, 0, nKeep)
            Array.Copy(mafHigh, nCount, mafHigh, 0, nKeep)
            Array.Copy(mafLow, nCount, mafLow, 0, nKeep)
            Array.Copy(mafClose, nCount, mafClose, 0, nKeep)
            Array.Copy(mafVolume, nCount, mafVolume, 0, nKeep)
            Array.Copy(madDate, nCount, madDate, 0, nKeep)
            Array.Copy(mafOpenInt, nCount, mafOpenInt, 0, nKeep)
            Array.Copy(malTBO, nCount, malTBO, 0, nKeep)
            If Not mafRatios Is Nothing AndAlso mafRatios.Length >= mlNumRec Then Array.Copy(mafRatios, nCount, mafRatios, 0, nKeep)
            mlNumRec = nKeep
            ResizeArrays(True, mlNumRec)
            mbDirty = True
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

#End Region

#Region " Bars and ticks "

    ''' <summary>
    ''' The start of the bar of this DP's periodicity and compression that dDate falls in. Ticks,
    ''' volume and range bars are each their own bar.
    ''' </summary>
    Private Function BarStart(ByVal dDate As Date) As Date
        Dim nCompression As Integer = Math.Max(CInt(mnCompression), 1)

        Select Case mnPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                Dim nMinutes As Integer = CInt(Math.Floor(dDate.TimeOfDay.TotalMinutes / nCompression)) * nCompression
                Return dDate.Date.AddMinutes(nMinutes)
            Case enuPeriodicity.enuPeriodDaily
                Return dDate.Date
            Case enuPeriodicity.enuPeriodWeekly
                Return dDate.Date.AddDays(-((dDate.DayOfWeek + 6) Mod 7))
            Case enuPeriodicity.enuPeriodMonthly
                Return New Date(dDate.Year, dDate.Month, 1)
            Case enuPeriodicity.enuPeriodQuarterly
                Return New Date(dDate.Year, ((dDate.Month - 1) \ 3) * 3 + 1, 1)
            Case enuPeriodicity.enuPeriodYearly
                Return New Date(dDate.Year, 1, 1)
            Case Else
                Return dDate
        End Select
    End Function

    ''' <summary>
    ''' Adds one price to the newest bar when it falls in the same bar, else starts a new bar;
    ''' True for a new bar. Intraday bars are dated by their start, longer bars by their last
    ''' price.
    ''' </summary>
    Private Function MergeBar(ByVal dDate As Date, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) As Boolean
        Dim dBar As Date = If(mnPeriodicity = enuPeriodicity.enuPeriodMinutes, BarStart(dDate), dDate)
        Dim bSameBar As Boolean = mlNumRec > 0 AndAlso BarStart(dDate) = BarStart(madDate(mlNumRec - 1)) AndAlso VTUtility70.CPeriod.IsTimeBased(mnPeriodicity)

        If bSameBar Then
            Dim j As Integer = mlNumRec - 1
            mafHigh(j) = Math.Max(mafHigh(j), fHigh)
            mafLow(j) = Math.Min(mafLow(j), fLow)
            mafClose(j) = fClose
            mafVolume(j) += fVolume
            mafOpenInt(j) = fOpenInt
            If mnPeriodicity <> enuPeriodicity.enuPeriodMinutes Then madDate(j) = dBar
            Return False
        End If

        If madDate Is Nothing OrElse mlNumRec >= madDate.Length Then ResizeArrays(True, mlNumRec + 32)
        mafOpen(mlNumRec) = fOpen
        mafHigh(mlNumRec) = fHigh
        mafLow(mlNumRec) = fLow
        mafClose(mlNumRec) = fClose
        mafVolume(mlNumRec) = fVolume
        mafOpenInt(mlNumRec) = fOpenInt
        madDate(mlNumRec) = dBar
        malTBO(mlNumRec) = If(mlNumRec > 0, malTBO(mlNumRec - 1) + 1, 0)
        mlNumRec += 1
        Return True
    End Function

    ''' <summary>
    ''' Appends bars of another periodicity (e.g. daily bars to a weekly DP), merging those that
    ''' fall in one bar of this DP.
    ''' </summary>
    Public Sub AddBarsToDP(ByVal nNumRec As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal adDate() As Date, ByVal afOpenInt() As Single)
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            For j As Integer = 0 To nNumRec - 1
                MergeBar(adDate(j), afOpen(j), afHigh(j), afLow(j), afClose(j), afVolume(j), If(afOpenInt Is Nothing, 0, afOpenInt(j)))
            Next j
            mbDirty = True
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Merges nTicks ticks into the bars; returns the number of new bars.
    ''' </summary>
    Public Function ProcessTicks(ByVal adTimes() As Date, ByVal afPrices() As Single, ByVal afVolume() As Single, ByVal nTicks As Integer) As Integer
        Dim nNewBars As Integer
        Dim nFirstNew As Integer = mlNumRec

        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            For j As Integer = 0 To nTicks - 1
                If MergeBar(adTimes(j), afPrices(j), afPrices(j), afPrices(j), afPrices(j), afVolume(j), 0) Then nNewBars += 1
            Next j
            mbDirty = True
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
        If nTicks > 0 Then UpdateCalculations(Math.Max(nFirstNew - 1, 0))
        Return nNewBars
    End Function

#End Region

#Region " Pairs and spreads "

    Public Overrides Property IsPairTrader() As Boolean
        Get
            Return mbPairTrader
        End Get
        Set(ByVal Value As Boolean)
            mbPairTrader = Value
        End Set
    End Property

    Public Overrides Property SpreadOperation() As enuSpreadOperation
        Get
            Return mnSpreadoperator
        End Get
        Set(ByVal Value As enuSpreadOperation)
            mnSpreadoperator = Value
        End Set
    End Property

    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Return GetSpreadSymbolPriceDate(moDp1, nPriceType, dDate)
        End Get
    End Property

    ''' <summary>
    ''' The price of one leg on dDate (or its last bar before it); 0 without that leg or bar.
    ''' </summary>
    Private Function GetSpreadSymbolPriceDate(ByVal oDP As IOTDP, ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        If oDP Is Nothing Then Return 0
        Dim nRec As Integer = oDP.FindRecordByDate(dDate)
        If nRec < 0 Then Return 0

        Select Case nPriceType
            Case enuPrice.enuOpen : Return GetSpreadSymbolPrice(oDP.ArrOpen, nRec)
            Case enuPrice.enuHigh : Return GetSpreadSymbolPrice(oDP.ArrHigh, nRec)
            Case enuPrice.enuLow : Return GetSpreadSymbolPrice(oDP.ArrLow, nRec)
            Case enuPrice.enuVolume : Return GetSpreadSymbolPrice(oDP.ArrVolume, nRec)
            Case Else : Return GetSpreadSymbolPrice(oDP.ArrClose, nRec)
        End Select
    End Function

    ''' <summary>
    ''' Sizes both legs to nSize bars, making each leg's DP on first use.
    ''' </summary>
    Public Sub SetPairPricesSize(ByVal nSize As Integer)
        If moDp1 Is Nothing Then moDp1 = NewLeg()
        If moDP2 Is Nothing Then moDP2 = NewLeg()
        moDp1.SetNumRec(nSize)
        moDP2.SetNumRec(nSize)
    End Sub

    Private Function NewLeg() As CDP
        Dim oLeg As New CDP
        oLeg.Initialize(String.Empty, msCountry, msExchange, mnSymbolType, mdTickSize, mnPeriodicity, mnCompression, moTradePeriodPC, moDPMgr, Nothing, Nothing)
        Return oLeg
    End Function

    ''' <summary>
    ''' Sets bar nRec of the first leg; it takes this DP's date of that bar.
    ''' </summary>
    Public Sub SetPairPrice1(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        SetPairPrice(moDp1, nRec, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt)
    End Sub

    Public Sub SetPairPrice2(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        SetPairPrice(moDP2, nRec, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt)
    End Sub

    Private Sub SetPairPrice(ByVal oLeg As IOTDP, ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        oLeg.SetPrice(nRec, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt)
        If Not madDate Is Nothing AndAlso nRec < madDate.Length Then
            Dim dDate As Date = madDate(nRec)
            oLeg.SetDate(nRec, dDate)
        End If
    End Sub

    ''' <summary>
    ''' A spread DP of two legs over the dates both have: each price is the legs' weighted
    ''' prices combined by nSpreadOperation (volume is their mean).
    ''' </summary>
    Public Shared Function CreateSpreadDP(ByVal oPair1 As CDP, ByVal oPair2 As CDP, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nSpreadOperation As enuSpreadOperation, ByVal fWeight1 As Single, ByVal fWeight2 As Single, ByVal oDPMgr As IOTDPMgr) As CDP
        Dim oSpread As New CDP
        Dim afA(), afB() As Single

        oSpread.Initialize(sSymbol, oPair1.Country, oPair1.Exchange, nSymbolType, oPair1.TickSize, nPeriodicity, oPair1.Compression, oPair1.TradePeriodPC, oDPMgr, Nothing, Nothing)
        oSpread.PairDP1 = oPair1
        oSpread.PairDP2 = oPair2
        oSpread.SpreadOperation = nSpreadOperation
        oSpread.RightEdgePairWeight1 = fWeight1
        oSpread.RightEdgePairWeight2 = fWeight2

        ReDim afA(4), afB(4)
        For j As Integer = 0 To oPair1.NumRec - 1
            Dim nRec2 As Integer = oPair2.FindRecordByDate(oPair1.Date(j))
            If nRec2 >= 0 AndAlso oPair2.Date(nRec2) = oPair1.Date(j) Then
                afA(0) = oPair1.Open(j) : afA(1) = oPair1.High(j) : afA(2) = oPair1.Low(j) : afA(3) = oPair1.Close(j)
                afB(0) = oPair2.Open(nRec2) : afB(1) = oPair2.High(nRec2) : afB(2) = oPair2.Low(nRec2) : afB(3) = oPair2.Close(nRec2)
                For k As Integer = 0 To 3
                    afA(k) = SpreadPrice(nSpreadOperation, afA(k) * fWeight1, afB(k) * fWeight2)
                Next k
                oSpread.MergeBar(oPair1.Date(j), afA(0), Math.Max(afA(0), Math.Max(afA(1), Math.Max(afA(2), afA(3)))), Math.Min(afA(0), Math.Min(afA(1), Math.Min(afA(2), afA(3)))), afA(3), (oPair1.Volume(j) + oPair2.Volume(nRec2)) / 2, 0)
            End If
        Next j
        Return oSpread
    End Function

    Private Shared Function SpreadPrice(ByVal nSpreadOperation As enuSpreadOperation, ByVal fA As Single, ByVal fB As Single) As Single
        Select Case nSpreadOperation
            Case enuSpreadOperation.Addition : Return fA + fB
            Case enuSpreadOperation.SubtractionAB : Return fA - fB
            Case enuSpreadOperation.SubtractionBA : Return fB - fA
            Case enuSpreadOperation.Multiplication : Return fA * fB
            Case enuSpreadOperation.DivisionAB : Return If(fB = 0, 0, fA / fB)
            Case enuSpreadOperation.DivisionBA : Return If(fA = 0, 0, fB / fA)
            Case Else : Return fA
        End Select
    End Function

#End Region

#Region " Calculations and Dispose "

    ''' <summary>
    ''' Removes the calculations added to this DP; bIncludeNative removes also those it makes
    ''' itself (GetDPCalculation).
    ''' </summary>
    Public Overrides Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            For j As Integer = mcolCalculations.Count - 1 To 0 Step -1
                If bIncludeNative OrElse Not IsNativeCalculation(mcolCalculations.GetByIndex(j)) Then mcolCalculations.RemoveAt(j)
            Next j
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

    Private Shared Function IsNativeCalculation(ByVal oCalculation As Object) As Boolean
        Return oCalculation.GetType.Assembly Is GetType(VTIndi70.CCalc_SimpleMovAvg).Assembly
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            mcolCalculations.Clear()
            If Not mcolChildDPs Is Nothing Then
                For Each oChild As CDP In mcolChildDPs.Values
                    oChild.Dispose()
                Next
                mcolChildDPs.Clear()
            End If
            mlNumRec = 0
            ResizeArrays(False, 0)
            mafRatios = Nothing
            moDp1 = Nothing
            moDP2 = Nothing
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

#End Region

End Class
