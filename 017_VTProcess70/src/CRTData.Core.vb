Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70

''' <summary>
''' Ratio settings of a pair-trader symbol: the two legs' symbols and weights, how the ratio is
''' computed and over how many bars.
''' </summary>
Public Structure t_RatioSettings
    Dim sSym1 As String
    Dim sSym2 As String
    Dim fWt1 As Single
    Dim fWt2 As Single
    Dim RatioMethod As enuSymPairRatioMethod
    Dim RatioType As enuPairRatioDateType
    Dim RatioLookbackPeriod As Integer
    Dim DetrendPeriod As Integer
    Dim UseDetrend As Boolean
    Dim sBetaRefSymbol As String
End Structure

''' <summary>
''' The core piece of CRTData: one symbol's price data per periodicity/compression (one
''' tPCRecord each in maryPCS), its last quote fields from the real-time feed, and the listeners
''' told of changes. The data server (CDataServer) makes one object a symbol and counts its
''' references; the store of goGlobals.goLoadSave keeps its bars between runs.
''' </summary>
Partial Public Class CRTData

    ''' <summary>
    ''' One periodicity/compression of the symbol: its bars, trade period, load and request state
    ''' and the ticks buffered for its forming bar.
    ''' </summary>
    Friend Structure tPCRecord
        Dim Periodicity As enuPeriodicity
        Dim Compression As Short
        Dim oDP As CDP
        Dim oTradePeriodPC As INSTradePeriodPC
        Dim MinRecs As Integer
        Dim DataLoadIsPending As Boolean
        Dim InitialDataLoaded As Boolean
        Dim DataOutdated As Boolean
        Dim bDataRequested As Boolean
        Dim bDataSavedUpToDate As Boolean
        Dim dLastSaved As Date
        Dim dStartDate As Date
        Dim dEndDate As Date
        Dim dRequested As Date
        Dim lNumRecsRequested As Integer
        Dim dLastTick As Date
        Dim dLastTickNotified As Date
        Dim dNextBar As Date
        Dim dNextBarNotified As Date
        Dim fLastUpdated As Single
        Dim nTicks As Integer
        Dim nMaxTicks As Integer
        Dim adTimes() As Date
        Dim afPrices() As Single
        Dim afVolume() As Single
    End Structure

    Private Const mlFIELDINTERESTHANDLEOFFSET As Integer = 1000
    Private Const OHLC_MASK As Integer = enuField.enuFieldOpen Or enuField.enuFieldHigh Or enuField.enuFieldLow Or enuField.enuFieldClose
    Private Const TICKS_BUFFER As Integer = 100

    Private msSymbol As String
    Private msName As String
    Private msCountry As String
    Private msExchange As String
    Private msExchangeAll As String
    Private msGroup As String
    Private msRelativeSymbol As String
    Private mnSymbolType As enuSymbolType
    Private mnSymbolClass As enuSymbolClass
    Private mbAllSessions As Boolean

    Private maryPCS(0) As tPCRecord
    Private mnPCCount As Integer

    Private mnHandle As Integer
    Private mnReferenceCount As Integer
    Private mnUIReferences As Integer
    Private mbEnabled As Boolean = True
    Private mbNativeDataSource As Boolean = True
    Private mbBadSymbol As Boolean
    Private mbPairTrader As Boolean
    Private mbLoadingData As Boolean
    Private mbCallLoadOTData As Boolean
    Private mbAdjustNumRec As Boolean
    Private mdStartDate As Date
    Private mfPriceModifier As Single
    Private mfSavedPriceModifier As Single
    Private mtRatioSettings As t_RatioSettings
    Private mafRatios() As Single = New Single() {}

    Private mcolNotify As New Generic.List(Of IOTDataNotify)
    Private mcolNotifyTicks As New Generic.List(Of IOTDataNotifyTicks)
    Private mcolRTData As New SortedList(Of String, CRTData)

    Private malFieldInterest() As enuField
    Private mnNumFieldInterest As Integer

    Private moLoadSave As INSLoadSave
    Private msDataPath As String = String.Empty
    Private msPath As String = String.Empty
    Private mnSourceIndex As Short

    ' The last quote of the feed.
    Private mfFieldOpen As Single
    Private mfFieldHigh As Single
    Private mfFieldLow As Single
    Private mfFieldLast As Single
    Private mfFieldClose As Single
    Private mfFieldPrevClose As Single
    Private mfFieldBid As Single
    Private mfFieldAsk As Single
    Private mfFieldVolume As Single
    Private mfFieldOpenInt As Single
    Private mfFieldTradeSize As Single
    Private mfFieldBidSize As Single
    Private mfFieldAskSize As Single
    Private mfField52WeekHigh As Single
    Private mfField52WeekLow As Single
    Private mfFieldNet As Single
    Private mfFieldNetPct As Single
    Private msFieldBidExchange As String = String.Empty
    Private msFieldAskExchange As String = String.Empty
    Private msFieldBidIndicator As String = String.Empty
    Private mdFieldTradeTime As Date

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A symbol's data, loaded through oLoadSave (the program's data store).
    ''' </summary>
    Friend Sub New(ByVal sSymbol As String, ByVal sName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sGroup As String, ByVal nSymbolType As enuSymbolType, ByVal oLoadSave As INSLoadSave)
        msSymbol = sSymbol
        msName = sName
        msCountry = sCountry
        msExchange = sExchange
        msExchangeAll = sExchange
        msGroup = sGroup
        mnSymbolType = nSymbolType
        moLoadSave = oLoadSave
    End Sub

#Region " Symbol "

    Public Property Symbol() As String Implements IOTRTData.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Public Property Name() As String Implements IOTRTData.Name
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public Property Country() As String Implements IOTRTData.Country
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    Public Property Exchange() As String Implements IOTRTData.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property

    Public Property ExchangeAll() As String Implements IOTRTData.ExchangeAll
        Get
            Return msExchangeAll
        End Get
        Set(ByVal Value As String)
            msExchangeAll = Value
        End Set
    End Property

    Public Property Group() As String Implements IOTRTData.Group
        Get
            Return msGroup
        End Get
        Set(ByVal Value As String)
            msGroup = Value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType Implements IOTRTData.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Public Property SymbolClass() As enuSymbolClass Implements IOTRTData.SymbolClass
        Get
            Return mnSymbolClass
        End Get
        Set(ByVal Value As enuSymbolClass)
            mnSymbolClass = Value
        End Set
    End Property

    Public Property RelativeSymbol() As String Implements IOTRTData.RelativeSymbol
        Get
            Return msRelativeSymbol
        End Get
        Set(ByVal Value As String)
            msRelativeSymbol = Value
        End Set
    End Property

    Public Property AllSessions() As Boolean Implements IOTRTData.AllSessions
        Get
            Return mbAllSessions
        End Get
        Set(ByVal Value As Boolean)
            mbAllSessions = Value
        End Set
    End Property

    ''' <summary>
    ''' A disabled symbol requests no data from the feed.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return mbEnabled
        End Get
        Set(ByVal Value As Boolean)
            mbEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The feed's handle of the symbol, 0 while none is open.
    ''' </summary>
    Friend Property Handle() As Integer
        Get
            Return mnHandle
        End Get
        Set(ByVal Value As Integer)
            mnHandle = Value
        End Set
    End Property

#End Region

#Region " Data state "

    Public ReadOnly Property DataLoadDone() As Boolean Implements IOTRTData.DataLoadDone
        Get
            For nPC As Integer = 0 To mnPCCount - 1
                If maryPCS(nPC).DataLoadIsPending Then Return False
            Next nPC
            Return True
        End Get
    End Property

    Public ReadOnly Property DataLoadDonePC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTRTData.DataLoadDonePC
        Get
            Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
            Return nPC >= 0 AndAlso Not maryPCS(nPC).DataLoadIsPending
        End Get
    End Property

    Public ReadOnly Property InitialDataLoaded() As Boolean Implements IOTRTData.InitialDataLoaded
        Get
            For nPC As Integer = 0 To mnPCCount - 1
                If Not maryPCS(nPC).InitialDataLoaded Then Return False
            Next nPC
            Return True
        End Get
    End Property

    Public ReadOnly Property InitialDataLoadedPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTRTData.InitialDataLoadedPC
        Get
            Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
            Return nPC >= 0 AndAlso maryPCS(nPC).InitialDataLoaded
        End Get
    End Property

    Public ReadOnly Property DataOutdated() As Boolean Implements IOTRTData.DataOutdated
        Get
            For nPC As Integer = 0 To mnPCCount - 1
                If maryPCS(nPC).DataOutdated Then Return True
            Next nPC
            Return False
        End Get
    End Property

    Public ReadOnly Property DataOutdatedPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTRTData.DataOutdatedPC
        Get
            Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
            Return nPC >= 0 AndAlso maryPCS(nPC).DataOutdated
        End Get
    End Property

    Public ReadOnly Property DP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTRTData.DP
        Get
            Return DPObject(nPeriodicity, nCompression)
        End Get
    End Property

    Public ReadOnly Property TradePeriodPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements IOTRTData.TradePeriodPC
        Get
            Return TP(nPeriodicity, nCompression)
        End Get
    End Property

    Public ReadOnly Property ReferenceCount() As Integer Implements IOTRTData.ReferenceCount
        Get
            Return mnReferenceCount
        End Get
    End Property

    ''' <summary>
    ''' The bars of a periodicity/compression, Nothing when it is not loaded.
    ''' </summary>
    Public Function DPObject(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CDP
        Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
        If nPC < 0 Then Return Nothing
        Return maryPCS(nPC).oDP
    End Function

    Public Function TP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
        If nPC < 0 Then Return Nothing
        Return maryPCS(nPC).oTradePeriodPC
    End Function

    ''' <summary>
    ''' The last quote's value as a Single, with the date of the last trade.
    ''' </summary>
    Public Function GetEODSingle(ByVal nField As enuField, ByRef dTimeStamp As Date) As Single Implements IOTRTData.GetEODSingle
        dTimeStamp = mdFieldTradeTime
        Return CSng(IOTRTData_GetRTFieldDouble(nField))
    End Function

    ''' <summary>
    ''' A chart field of the last bar of a periodicity/compression as text; bShort gives prices
    ''' with at most two decimals.
    ''' </summary>
    Public Function GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String Implements IOTRTData.GetRTStatisticEx
        Dim oDP As CDP = DPObject(nPeriodicity, nCompression)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return String.Empty
        Dim j As Integer = oDP.NumRec - 1
        Dim fValue As Single
        Select Case nField
            Case enuChartField.enuChartFieldOpen : fValue = oDP.Open(j)
            Case enuChartField.enuChartFieldHigh : fValue = oDP.High(j)
            Case enuChartField.enuChartFieldLow : fValue = oDP.Low(j)
            Case enuChartField.enuChartFieldLast, enuChartField.enuChartFieldClose : fValue = oDP.Close(j)
            Case enuChartField.enuChartFieldPrevClose : If j > 0 Then fValue = oDP.Close(j - 1)
            Case enuChartField.enuChartFieldVolume : Return CStr(oDP.Volume(j))
            Case enuChartField.enuChartFieldOpenInt : Return CStr(oDP.OpenInt(j))
            Case enuChartField.enuChartFieldTradeTime : Return CStr(oDP.Date(j))
            Case Else : Return String.Empty
        End Select
        Return If(bShort, fValue.ToString("0.##"), CStr(fValue))
    End Function

    ''' <summary>
    ''' True while a view (a chart or a list) holds the symbol: its requests then come first.
    ''' </summary>
    Private ReadOnly Property HasUIReferences() As Boolean
        Get
            Return mnUIReferences > 0
        End Get
    End Property

    ''' <summary>
    ''' Bars of the feed exist for time-based periodicities; tick, volume and range bars are made
    ''' from the ticks only.
    ''' </summary>
    Private Function AllowRequestData(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return mbNativeDataSource AndAlso nPeriodicity >= enuPeriodicity.enuPeriodMinutes AndAlso nPeriodicity <= enuPeriodicity.enuPeriodYearly
    End Function

    ''' <summary>
    ''' The program's time of the market (the lab date in lab mode).
    ''' </summary>
    Private Function DataNow() As Date
        Return goGlobals.OT_Now
    End Function

    ''' <summary>
    ''' The start date of a request that resumes from the last save: the bar after the last one
    ''' saved, or the last bar itself when it was saved before it ended.
    ''' </summary>
    Private Function AdjustStartDate(ByVal dLastBar As Date, ByVal dLastSaved As Date, ByVal oTP As INSTradePeriodPC) As Date
        If dLastSaved < oTP.NextTradeDate(dLastBar) Then Return dLastBar
        Return oTP.NextTradeDate(dLastBar)
    End Function

#End Region

#Region " References "

    ''' <summary>
    ''' Counts one more holder and adds its listeners; a chart counts as a view.
    ''' </summary>
    Friend Sub AddReference(ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)
        mnReferenceCount += 1
        If Not oNotify Is Nothing AndAlso Not mcolNotify.Contains(oNotify) Then
            mcolNotify.Add(oNotify)
            If oNotify.IsChart Then mnUIReferences += 1
        End If
        If Not oNotifyTicks Is Nothing AndAlso Not mcolNotifyTicks.Contains(oNotifyTicks) Then mcolNotifyTicks.Add(oNotifyTicks)
    End Sub

    ''' <summary>
    ''' Counts one holder less and removes its listeners; returns the references left.
    ''' </summary>
    Friend Function FreeReference(ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As Integer
        If mnReferenceCount > 0 Then mnReferenceCount -= 1
        If Not oNotify Is Nothing AndAlso mcolNotify.Remove(oNotify) Then
            If oNotify.IsChart Then mnUIReferences -= 1
        End If
        If Not oNotifyTicks Is Nothing Then mcolNotifyTicks.Remove(oNotifyTicks)
        Return mnReferenceCount
    End Function

    ''' <summary>
    ''' Frees what the data holds: the DPs, the trade periods and the members of a group.
    ''' </summary>
    Private Sub Destroy()
        For nPC As Integer = 0 To mnPCCount - 1
            With maryPCS(nPC)
                If Not .oDP Is Nothing Then .oDP.Dispose()
                .oDP = Nothing
                If Not .oTradePeriodPC Is Nothing Then goTradePeriodMgr.FreeReference(.oTradePeriodPC, Nothing)
                .oTradePeriodPC = Nothing
                .nTicks = 0
            End With
        Next nPC
        TerminateGroup()
    End Sub

#End Region

#Region " Loading and saving "

    ''' <summary>
    ''' Loads a periodicity/compression's saved bars from the data store into oDP: those from
    ''' dStartDate on, at least nMinRecs of them. bDataOutdated tells that the last bar saved is
    ''' before the last trade date, dLastSaved when the store was written last (1/1/1900 when
    ''' there is nothing saved).
    ''' </summary>
    Private Sub LoadRTData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal nMinRecs As Integer, ByRef oDP As CDP, ByVal sExchange As String, ByRef bDataOutdated As Boolean, ByRef dLastSaved As Date)
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim dLastUpdated As Date
        Dim nNumRec As Integer

        dLastSaved = #1/1/1900#
        bDataOutdated = False
        If moLoadSave Is Nothing Then Exit Sub

        nNumRec = moLoadSave.LoadData(msSymbol, msCountry, sExchange, mnSymbolType, msDataPath, goWorld.ProfileMode, 0, Nothing, nPeriodicity, nCompression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
        If nNumRec <= 0 Then Exit Sub

        ' Keeps the bars from the start date on, or the last nMinRecs when fewer remain.
        Dim nFirst As Integer = 0
        Do While nFirst < nNumRec - nMinRecs AndAlso adDate(nFirst) < dStartDate
            nFirst += 1
        Loop
        Dim oTP As INSTradePeriodPC = oDP.TradePeriodPC
        For j As Integer = nFirst To nNumRec - 1
            oDP.AddBar(adDate(j), oTP.ConvertDateToTBO(adDate(j)), afOpen(j), afHigh(j), afLow(j), afClose(j), afVolume(j), afOpenInt(j), False)
        Next j
        oDP.ProcessDP(False, False, 0, gbTraceData)

        dLastSaved = dLastUpdated
        bDataOutdated = adDate(nNumRec - 1) < oTP.MakeTradeDate(DataNow())
    End Sub

    ''' <summary>
    ''' Writes a periodicity/compression's last nMinRecs bars to the data store; the bars saved
    ''' before the first of them stay.
    ''' </summary>
    Private Sub SaveDP(ByVal oDP As CDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nMinRecs As Integer)
        If moLoadSave Is Nothing OrElse moLoadSave.ReadOnly OrElse oDP Is Nothing Then Exit Sub
        Dim nNumRec As Integer = oDP.NumRec
        Dim nFirst As Integer = Math.Max(0, nNumRec - Math.Max(nMinRecs, 1))
        Dim nCount As Integer = nNumRec - nFirst
        If nCount <= 0 Then Exit Sub

        Dim adDate(nCount - 1) As Date
        Dim afOpen(nCount - 1) As Single, afHigh(nCount - 1) As Single, afLow(nCount - 1) As Single
        Dim afClose(nCount - 1) As Single, afVolume(nCount - 1) As Single, afOpenInt(nCount - 1) As Single
        For j As Integer = 0 To nCount - 1
            adDate(j) = oDP.Date(nFirst + j)
            afOpen(j) = oDP.Open(nFirst + j)
            afHigh(j) = oDP.High(nFirst + j)
            afLow(j) = oDP.Low(nFirst + j)
            afClose(j) = oDP.Close(nFirst + j)
            afVolume(j) = oDP.Volume(nFirst + j)
            afOpenInt(j) = oDP.OpenInt(nFirst + j)
        Next j
        moLoadSave.SaveData(msSymbol, msCountry, msExchange, mnSymbolType, msName, msDataPath, goWorld.ProfileMode, nPeriodicity, nCompression, True, nCount, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, 0)
        Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
        If nPC >= 0 Then maryPCS(nPC).dLastSaved = Now
    End Sub

    ''' <summary>
    ''' Sets the quote fields from the last bars loaded: the daily bars when there are, else those
    ''' of the first periodicity.
    ''' </summary>
    Private Sub LoadDataFields()
        Dim oDP As CNSDPBase = GetNetChangeDP()
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub
        Dim j As Integer = oDP.NumRec - 1
        mfFieldOpen = oDP.Open(j)
        mfFieldHigh = oDP.High(j)
        mfFieldLow = oDP.Low(j)
        mfFieldLast = oDP.Close(j)
        mfFieldClose = oDP.Close(j)
        mfFieldVolume = oDP.Volume(j)
        If j > 0 Then mfFieldPrevClose = oDP.Close(j - 1)
        If mdFieldTradeTime = Date.MinValue Then mdFieldTradeTime = oDP.Date(j)
    End Sub

    ''' <summary>
    ''' The DP of a composite or pair symbol from its members' bars.
    ''' </summary>
    Private Sub CompositeCreateDP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim nPC As Integer = PCRecord(nPeriodicity, nCompression, -1)
        CompositeAverageDPs(nPC, Date.MinValue, msSymbol)
        maryPCS(nPC).DataLoadIsPending = False
        maryPCS(nPC).InitialDataLoaded = True
        NotifyForHistoricalUpdates(nPC, True)
    End Sub

#End Region

#Region " Bars from the feed "

    ''' <summary>
    ''' The number of bars of the DP that the new bars, starting at dFirstNew, leave in place.
    ''' </summary>
    Private Function ValidateDP(ByVal nPC As Integer, ByVal nNumRecs As Integer, ByVal dFirstNew As Date) As Integer
        Dim oDP As CDP = maryPCS(nPC).oDP
        Dim nValid As Integer = oDP.NumRec
        Do While nValid > 0 AndAlso oDP.Date(nValid - 1) >= dFirstNew
            nValid -= 1
        Loop
        Return nValid
    End Function

    ''' <summary>
    ''' Adjusts bars of the feed by the symbol's price modifier (splits and dividends), from
    ''' nStart on.
    ''' </summary>
    Private Sub AdjustDPDataWithPriceModifier(ByVal bSaved As Boolean, ByVal nStart As Integer, ByVal nNumRecs As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single)
        Dim fModifier As Single = If(bSaved, mfSavedPriceModifier, mfPriceModifier)
        If fModifier = 0 OrElse fModifier = 1 Then Exit Sub
        For j As Integer = nStart To nNumRecs - 1
            afOpen(j) *= fModifier
            afHigh(j) *= fModifier
            afLow(j) *= fModifier
            afClose(j) *= fModifier
        Next j
    End Sub

    ''' <summary>
    ''' Keeps the first nValid bars of the DP and appends the new ones; returns the bars the DP
    ''' then holds.
    ''' </summary>
    Private Function UpdateDPWithBars(ByVal nPC As Integer, ByVal nNumRecs As Integer, ByVal nValid As Integer, ByRef adDateTime() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Integer
        With maryPCS(nPC)
            .oDP.SetNumRec(nValid)
            For j As Integer = 0 To nNumRecs - 1
                .oDP.AddBar(adDateTime(j), .oTradePeriodPC.ConvertDateToTBO(adDateTime(j)), afOpen(j), afHigh(j), afLow(j), afClose(j), afVolume(j), If(afOpenInt Is Nothing, 0, afOpenInt(j)), False)
            Next j
            .oDP.ProcessDP(False, False, nValid, gbTraceData)
            Return .oDP.NumRec
        End With
    End Function

    ''' <summary>
    ''' Tells the listeners that bars of the feed came in; with bEndOfData the request is done.
    ''' </summary>
    Private Sub NotifyForHistoricalUpdates(ByVal nPC As Integer, ByVal bEndOfData As Boolean)
        With maryPCS(nPC)
            If bEndOfData Then
                .DataLoadIsPending = False
                .DataOutdated = False
                .InitialDataLoaded = True
            End If
        End With
        SetDataStatus()
        For Each oNotify As IOTDataNotify In mcolNotify.ToArray
            If Not oNotify Is Nothing Then
                oNotify.NotifyChange(Me, If(bEndOfData, enuDataChangedType.enuRTData_DPChanged, enuDataChangedType.enuRTData_StatusChangedPC), maryPCS(nPC).Periodicity, maryPCS(nPC).Compression)
            End If
        Next oNotify
    End Sub

    ''' <summary>
    ''' Tells the listeners that the data's state (loading, loaded, outdated) changed.
    ''' </summary>
    Private Sub SetDataStatus()
        For Each oNotify As IOTDataNotify In mcolNotify.ToArray
            If Not oNotify Is Nothing Then oNotify.NotifyChange(Me, enuDataChangedType.enuRTData_StatusChanged, CType(0, enuPeriodicity), 0)
        Next oNotify
    End Sub

#End Region

#Region " Ticks from the feed "

    ''' <summary>
    ''' Takes one set of quote fields of the feed: stores them, buffers a trade into each
    ''' periodicity's forming bar and into afTradePrice/adTradeTime (at nNumTrades), and with
    ''' bLastTick merges the buffered ticks into the bars and tells the listeners.
    ''' </summary>
    Private Sub ProcessTicks(ByVal nNumFields As Integer, ByRef anFields() As enuField, ByRef aoValues() As Object, ByVal bCorrection As Boolean, ByVal bLastTick As Boolean, ByRef nNumTrades As Integer, ByRef afTradePrice() As Single, ByRef adTradeTime() As Date)
        Dim nFields As Integer
        Dim fTradePrice As Single
        Dim fTradeSize As Single
        Dim dTradeTime As Date = mdFieldTradeTime
        Dim bTrade As Boolean

        For j As Integer = 0 To nNumFields - 1
            Dim oValue As Object = aoValues(j)
            nFields = nFields Or anFields(j)
            Select Case anFields(j)
                Case enuField.enuFieldOpen : mfFieldOpen = CSng(oValue)
                Case enuField.enuFieldHigh : mfFieldHigh = CSng(oValue)
                Case enuField.enuFieldLow : mfFieldLow = CSng(oValue)
                Case enuField.enuFieldClose : mfFieldClose = CSng(oValue)
                Case enuField.enuFieldPrevClose : mfFieldPrevClose = CSng(oValue)
                Case enuField.enuFieldBid : mfFieldBid = CSng(oValue)
                Case enuField.enuFieldAsk : mfFieldAsk = CSng(oValue)
                Case enuField.enuFieldVolume : mfFieldVolume = CSng(oValue)
                Case enuField.enuFieldOpenInt : mfFieldOpenInt = CSng(oValue)
                Case enuField.enuFieldBidSize : mfFieldBidSize = CSng(oValue)
                Case enuField.enuFieldAskSize : mfFieldAskSize = CSng(oValue)
                Case enuField.enuFieldBidExchange : msFieldBidExchange = CStr(oValue)
                Case enuField.enuFieldAskExchange : msFieldAskExchange = CStr(oValue)
                Case enuField.enuField52WeekHigh : mfField52WeekHigh = CSng(oValue)
                Case enuField.enuField52WeekLow : mfField52WeekLow = CSng(oValue)
                Case enuField.enuFieldBidIndicator : msFieldBidIndicator = CStr(oValue)
                Case enuField.enuFieldTradeSize : fTradeSize = CSng(oValue)
                Case enuField.enuFieldTradeTime : dTradeTime = CDate(oValue)
                Case enuField.enuFieldLast
                    fTradePrice = CSng(oValue)
                    bTrade = True
            End Select
        Next j

        If bTrade AndAlso Not bCorrection Then
            If IsBadTick(dTradeTime, mfFieldLast, fTradePrice, enuField.enuFieldLast) Then
                bTrade = False
            Else
                mfFieldLast = fTradePrice
                mfFieldTradeSize = fTradeSize
                mdFieldTradeTime = dTradeTime
                For nPC As Integer = 0 To mnPCCount - 1
                    With maryPCS(nPC)
                        If .nTicks >= .nMaxTicks Then
                            .nMaxTicks = Math.Max(TICKS_BUFFER, .nMaxTicks * 2)
                            ReDim Preserve .adTimes(.nMaxTicks)
                            ReDim Preserve .afPrices(.nMaxTicks)
                            ReDim Preserve .afVolume(.nMaxTicks)
                        End If
                        ' A daily or longer bar is dated by its trade date, an intraday one by the trade time.
                        .adTimes(.nTicks) = If(.Periodicity >= enuPeriodicity.enuPeriodDaily, .oTradePeriodPC.MakeTradeDate(dTradeTime), dTradeTime)
                        .afPrices(.nTicks) = fTradePrice
                        .afVolume(.nTicks) = fTradeSize
                        .nTicks += 1
                    End With
                Next nPC
                If nNumTrades > UBound(afTradePrice) Then
                    ReDim Preserve afTradePrice(nNumTrades)
                    ReDim Preserve adTradeTime(nNumTrades)
                End If
                afTradePrice(nNumTrades) = fTradePrice
                adTradeTime(nNumTrades) = dTradeTime
                nNumTrades += 1
            End If
        End If

        If bLastTick Then
            UpdateDPAndNotifyClients(True, nFields, (nFields And OHLC_MASK) <> 0)
            For Each oNotify As IOTDataNotify In mcolNotify.ToArray
                If Not oNotify Is Nothing Then oNotify.NotifyTick(Me, bTrade, True)
            Next oNotify
        End If
    End Sub

#End Region

#Region " Pair trader ratios "

    ''' <summary>
    ''' The dates that all the DPs given cover: from the latest first bar to the earliest last.
    ''' </summary>
    Private Shared Sub FindTheDateRangeToCoverAllDPs(ByVal oDP1 As CDP, ByVal oDP2 As CDP, ByVal oDPRef As CDP, ByRef dStartDate As Date, ByRef dEndDate As Date)
        dStartDate = Date.MinValue
        dEndDate = Date.MaxValue
        For Each oDP As CDP In New CDP() {oDP1, oDP2, oDPRef}
            If Not oDP Is Nothing AndAlso oDP.NumRec > 0 Then
                If oDP.Date(0) > dStartDate Then dStartDate = oDP.Date(0)
                If oDP.Date(oDP.NumRec - 1) < dEndDate Then dEndDate = oDP.Date(oDP.NumRec - 1)
            End If
        Next oDP
    End Sub

    ''' <summary>
    ''' Drops the bars before dStartDate from each DP given.
    ''' </summary>
    Private Shared Sub MakeDpsWithSameStartDate(ByVal oDP1 As CDP, ByVal oDP2 As CDP, ByVal oDPRef As CDP, ByVal dStartDate As Date, ByVal dEndDate As Date)
        For Each oDP As CDP In New CDP() {oDP1, oDP2, oDPRef}
            If Not oDP Is Nothing Then oDP.ReduceDataByStartDate(dStartDate)
        Next oDP
    End Sub

    ''' <summary>
    ''' The ratio of the first leg to the second at each bar, over the last nLookback bars: of
    ''' their average closes, average ranges, standard deviations, or betas to the reference
    ''' symbol; with bUseDetrend the closes are taken less their nDetrendPeriod-bar average.
    ''' fRatio is the ratio of the last bar.
    ''' </summary>
    Private Shared Sub DetrendOrDynamicCalculation(ByVal oDP1 As CDP, ByVal oDP2 As CDP, ByVal oDPRef As CDP, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nLookback As Integer, ByVal nDetrendPeriod As Integer, ByVal nMethod As enuSymPairRatioMethod, ByVal nType As enuPairRatioDateType, ByRef fRatio As Single, ByVal bUseDetrend As Boolean, ByRef afRatio() As Single)
        Dim nNumRec As Integer = Math.Min(oDP1.NumRec, oDP2.NumRec)
        If Not oDPRef Is Nothing Then nNumRec = Math.Min(nNumRec, oDPRef.NumRec)
        ReDim afRatio(Math.Max(nNumRec, 1) - 1)
        nLookback = Math.Max(nLookback, 2)
        For k As Integer = 0 To nNumRec - 1
            Dim nFirst As Integer = Math.Max(0, k - nLookback + 1)
            Dim dLeg1 As Double = PairStatistic(oDP1, oDPRef, nFirst, k, nMethod, bUseDetrend, nDetrendPeriod)
            Dim dLeg2 As Double = PairStatistic(oDP2, oDPRef, nFirst, k, nMethod, bUseDetrend, nDetrendPeriod)
            afRatio(k) = If(dLeg2 = 0, 0, CSng(dLeg1 / dLeg2))
        Next k
        If nNumRec > 0 Then fRatio = afRatio(nNumRec - 1)
    End Sub

    Private Shared Function PairStatistic(ByVal oDP As CDP, ByVal oDPRef As CDP, ByVal nFirst As Integer, ByVal nLast As Integer, ByVal nMethod As enuSymPairRatioMethod, ByVal bUseDetrend As Boolean, ByVal nDetrendPeriod As Integer) As Double
        Dim nCount As Integer = nLast - nFirst + 1
        Dim adValue(nCount - 1) As Double
        Dim dMean As Double
        For j As Integer = 0 To nCount - 1
            Dim nRec As Integer = nFirst + j
            adValue(j) = oDP.Close(nRec)
            If bUseDetrend AndAlso nDetrendPeriod > 0 Then
                Dim nFrom As Integer = Math.Max(0, nRec - nDetrendPeriod + 1)
                For i As Integer = nFrom To nRec
                    adValue(j) -= oDP.Close(i) / (nRec - nFrom + 1)
                Next i
            End If
            dMean += adValue(j) / nCount
        Next j
        Select Case nMethod
            Case enuSymPairRatioMethod.ATRRatio
                Dim dRange As Double
                For j As Integer = nFirst To nLast
                    dRange += (oDP.High(j) - oDP.Low(j)) / nCount
                Next j
                Return dRange
            Case enuSymPairRatioMethod.SDRRatio
                Dim dVariance As Double
                For j As Integer = 0 To nCount - 1
                    dVariance += (adValue(j) - dMean) ^ 2 / nCount
                Next j
                Return Math.Sqrt(dVariance)
            Case enuSymPairRatioMethod.BetaRatio
                If oDPRef Is Nothing OrElse nCount < 2 Then Return 0
                Dim dCovariance, dVarianceRef, dMeanRef As Double
                For j As Integer = nFirst To nLast
                    dMeanRef += oDPRef.Close(j) / nCount
                Next j
                For j As Integer = 0 To nCount - 1
                    dCovariance += (adValue(j) - dMean) * (oDPRef.Close(nFirst + j) - dMeanRef)
                    dVarianceRef += (oDPRef.Close(nFirst + j) - dMeanRef) ^ 2
                Next j
                Return If(dVarianceRef = 0, 0, dCovariance / dVarianceRef)
            Case Else
                Return dMean
        End Select
    End Function

#End Region

#Region " IOTDataNotify: the members of a group "

    Private ReadOnly Property IOTDataNotify_Name() As String Implements IOTDataNotify.Name
        Get
            Return msSymbol
        End Get
    End Property

    Private ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A member's tick: a composite or pair symbol recomputes its last bar.
    ''' </summary>
    Private Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        If Not bTrade Then Exit Sub
        For nPC As Integer = 0 To mnPCCount - 1
            If mbPairTrader Then UpdatePairTraderLastBar(nPC) Else CompositeAverageDPs(nPC, maryPCS(nPC).oDP.Date(Math.Max(maryPCS(nPC).oDP.NumRec - 1, 0)), oRTData.Symbol)
        Next nPC
    End Sub

    Private Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
        If nPC >= 0 Then CompositeAverageDPs(nPC, Date.MinValue, oRTData.Symbol)
    End Sub

    Private Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
        If nMessage <> enuDataChangedType.enuRTData_DPChanged Then Exit Sub
        Dim nPC As Integer = PCRecordIndex(nPeriodicity, nCompression)
        If nPC >= 0 Then CompositeCreateDP(nPeriodicity, nCompression)
    End Sub

#End Region

End Class
