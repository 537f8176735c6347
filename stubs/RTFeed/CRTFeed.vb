' A stand-in for the real-time datafeed server, which cannot be had here. It answers history
' requests with the bars of the program's price-data store (INSLoadSave) and computes its ticks
' from those bars: each trade is a step of a random walk from the last daily close, the step sized
' by the bars' average true range.
Option Strict On
Option Explicit On

Imports System.Threading
Imports VTBase70

Public Class CRTFeed
    Implements IOTRealTimeV2

    ''' <summary>
    ''' Milliseconds between two ticks.
    ''' </summary>
    Private Const mnTICK_MS As Integer = 500
    ''' <summary>
    ''' How many of the last daily bars the average true range and the average volume span.
    ''' </summary>
    Private Const mnATR_BARS As Integer = 14
    ''' <summary>
    ''' Ticks that make up one bar: a walk of this many steps wanders about one average true range,
    ''' and their trade sizes add up to about one bar's volume.
    ''' </summary>
    Private Const mnTICKS_PER_BAR As Integer = 400

    ''' <summary>
    ''' An open symbol and the trading day its ticks make up. bHasBars is False when the store holds
    ''' no daily bars for it; such a symbol gets no ticks.
    ''' </summary>
    Private Class CFeedSymbol
        Public sSymbol As String
        Public sCountry As String
        Public sExchange As String
        Public nSymbolType As enuSymbolType
        Public nFields As Integer = enuField.enuFieldAll
        Public bHasBars As Boolean
        Public oRandom As Random
        Public fStep As Double
        Public fTradeSize As Double
        Public fPrevClose As Double
        Public fLast As Double
        Public fOpen As Double
        Public fHigh As Double
        Public fLow As Double
        Public fVolume As Double
    End Class

    Private ReadOnly moStore As INSLoadSave
    Private ReadOnly moLock As New Object
    Private ReadOnly mcolClients As New Dictionary(Of Integer, IOTRealTimeClient)
    Private ReadOnly mcolSymbols As New Dictionary(Of Integer, CFeedSymbol)
    Private mnLastCookie As Integer
    Private mnLastHandle As Integer
    Private mbConnected As Boolean
    Private moTimer As Timer
    Private moContext As SynchronizationContext

    Public Sub New(ByVal oStore As INSLoadSave)
        moStore = oStore
    End Sub

    Public ReadOnly Property VendorName() As String Implements IOTRealTimeV2.VendorName
        Get
            Return "RTFeed"
        End Get
    End Property

    Default Public ReadOnly Property Connected(ByVal nService As enuService) As Boolean Implements IOTRealTimeV2.Connected
        Get
            Return mbConnected
        End Get
    End Property

    Public ReadOnly Property EnableFastNotify() As Boolean Implements IOTRealTimeV2.EnableFastNotify
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Connects every service and starts the ticks. The callbacks go to the synchronization
    ''' context of the caller (the program's window thread) when it has one, else they come
    ''' straight from the timer's thread.
    ''' </summary>
    Public Sub Initialize(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short) Implements IOTRealTimeV2.Initialize
        SyncLock moLock
            If mbConnected Then Exit Sub
            moContext = SynchronizationContext.Current
            mbConnected = True
            moTimer = New Timer(AddressOf OnTimer, Nothing, mnTICK_MS, mnTICK_MS)
        End SyncLock
        Notify(Sub(oClient) oClient.OnLogon(enuErrorCode.enuSuccess))
        Notify(Sub(oClient) oClient.OnConnect())
    End Sub

    Public Sub Terminate() Implements IOTRealTimeV2.Terminate
        SyncLock moLock
            If Not mbConnected Then Exit Sub
            mbConnected = False
            moTimer.Dispose()
            moTimer = Nothing
        End SyncLock
        Notify(Sub(oClient) oClient.OnDisconnect(enuErrorCode.enuErrorProgramaticDisconnect))
    End Sub

    ''' <summary>
    ''' A symbol without daily bars in the store still gets its handle, then OnSymbolError with
    ''' enuErrorInvalidSymbol, and no ticks.
    ''' </summary>
    Public Function OpenSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUsePrePostMarketData As Boolean) As Integer Implements IOTRealTimeV2.OpenSymbol
        Dim oSymbol As New CFeedSymbol With {.sSymbol = sSymbol, .sCountry = sCountry, .sExchange = sExchange, .nSymbolType = nSymbolType}
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim nBars As Integer = LoadBars(oSymbol, enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
        Dim nHandle As Integer

        If nBars > 0 Then StartDay(oSymbol, nBars, afHigh, afLow, afClose, afVolume)
        SyncLock moLock
            mnLastHandle += 1
            nHandle = mnLastHandle
            mcolSymbols.Add(nHandle, oSymbol)
        End SyncLock
        If nBars <= 0 Then Notify(Sub(oClient) oClient.OnSymbolError(nHandle, enuErrorCode.enuErrorInvalidSymbol))
        Return nHandle
    End Function

    ''' <summary>
    ''' Answers with OnDataChange: the store's bars between the dates (a zero date leaves that end
    ''' open), and of those the last nNumRecs when nNumRecs is above zero.
    ''' </summary>
    Public Function RequestData(ByVal lSymbolHandle As Integer, ByVal dStartDatetime As Date, ByVal dEndDateTime As Date, ByVal nNumRecs As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDownloadCompression As Short, ByVal bDownloadPrePostMarketData As Boolean) As Boolean Implements IOTRealTimeV2.RequestData
        Dim oSymbol As CFeedSymbol = Nothing
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim colIndex As New List(Of Integer)

        SyncLock moLock
            If Not mcolSymbols.TryGetValue(lSymbolHandle, oSymbol) Then Return False
        End SyncLock
        Dim nBars As Integer = LoadBars(oSymbol, nPeriodicity, nCompression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
        For i As Integer = 0 To nBars - 1
            If (dStartDatetime = Date.MinValue OrElse adDate(i) >= dStartDatetime) AndAlso _
               (dEndDateTime = Date.MinValue OrElse adDate(i) <= dEndDateTime) Then colIndex.Add(i)
        Next
        If nNumRecs > 0 AndAlso colIndex.Count > nNumRecs Then colIndex.RemoveRange(0, colIndex.Count - nNumRecs)

        Dim adOADate() As Double = colIndex.Select(Function(i) adDate(i).ToOADate()).ToArray()
        Dim afO() As Single = Pick(afOpen, colIndex), afH() As Single = Pick(afHigh, colIndex), afL() As Single = Pick(afLow, colIndex)
        Dim afC() As Single = Pick(afClose, colIndex), afV() As Single = Pick(afVolume, colIndex), afOI() As Single = Pick(afOpenInt, colIndex)
        Notify(Sub(oClient) oClient.OnDataChange(lSymbolHandle, nPeriodicity, nCompression, adOADate.Length, adOADate, afO, afH, afL, afC, afV, afOI, True, False))
        Return True
    End Function

    ''' <summary>
    ''' The mask of enuField bits the symbol's ticks carry; every field until it is set.
    ''' </summary>
    Public Property RequestFields(ByVal lSymbolHandle As Integer) As Integer Implements IOTRealTimeV2.RequestFields
        Get
            Dim oSymbol As CFeedSymbol = Nothing
            SyncLock moLock
                If mcolSymbols.TryGetValue(lSymbolHandle, oSymbol) Then Return oSymbol.nFields
            End SyncLock
            Return 0
        End Get
        Set(ByVal nValue As Integer)
            Dim oSymbol As CFeedSymbol = Nothing
            SyncLock moLock
                If mcolSymbols.TryGetValue(lSymbolHandle, oSymbol) Then oSymbol.nFields = nValue
            End SyncLock
        End Set
    End Property

    Public Sub CloseSymbol(ByVal lSymbolHandle As Integer) Implements IOTRealTimeV2.CloseSymbol
        SyncLock moLock
            mcolSymbols.Remove(lSymbolHandle)
        End SyncLock
    End Sub

    Public Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements IOTRealTimeV2.VendorSymbol
        Return sOTSymbol
    End Function

    Public Function Advise(ByRef oRTClient As IOTRealTimeClient, ByVal lAdvEventMask As Integer) As Integer Implements IOTRealTimeV2.Advise
        SyncLock moLock
            mnLastCookie += 1
            mcolClients.Add(mnLastCookie, oRTClient)
            Return mnLastCookie
        End SyncLock
    End Function

    Public Sub Unadvise(ByVal lCookie As Integer) Implements IOTRealTimeV2.Unadvise
        SyncLock moLock
            mcolClients.Remove(lCookie)
        End SyncLock
    End Sub

    Private Function LoadBars(ByVal oSymbol As CFeedSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Integer
        Dim dLastUpdated As Date
        With oSymbol
            Return moStore.LoadData(.sSymbol, .sCountry, .sExchange, .nSymbolType, "", enuProfileMode.enuRT, 0, Date.MinValue, nPeriodicity, nCompression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
        End With
    End Function

    Private Shared Function Pick(ByVal afValues() As Single, ByVal colIndex As List(Of Integer)) As Single()
        Return colIndex.Select(Function(i) afValues(i)).ToArray()
    End Function

    ''' <summary>
    ''' Sizes the walk from the last mnATR_BARS bars: a step of the average true range over the
    ''' square root of mnTICKS_PER_BAR, and a trade size of the average volume over mnTICKS_PER_BAR.
    ''' The day starts at the last close.
    ''' </summary>
    Private Shared Sub StartDay(ByVal oSymbol As CFeedSymbol, ByVal nBars As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single)
        Dim nFirst As Integer = Math.Max(0, nBars - mnATR_BARS)
        Dim fRange As Double
        Dim fVolume As Double

        For i As Integer = nFirst To nBars - 1
            Dim fHigh As Double = afHigh(i)
            Dim fLow As Double = afLow(i)
            If i > 0 Then
                fHigh = Math.Max(fHigh, afClose(i - 1))
                fLow = Math.Min(fLow, afClose(i - 1))
            End If
            fRange += fHigh - fLow
            fVolume += afVolume(i)
        Next
        With oSymbol
            .fStep = fRange / (nBars - nFirst) / Math.Sqrt(mnTICKS_PER_BAR)
            .fTradeSize = fVolume / (nBars - nFirst) / mnTICKS_PER_BAR
            .fPrevClose = afClose(nBars - 1)
            .fLast = .fPrevClose
            .oRandom = New Random(.sSymbol.GetHashCode() Xor Environment.TickCount)
            .bHasBars = True
        End With
    End Sub

    Private Sub OnTimer(ByVal oState As Object)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colTrades As New List(Of Action(Of IOTRealTimeClient))
            SyncLock moLock
                If Not mbConnected Then Exit Sub
                For Each oPair As KeyValuePair(Of Integer, CFeedSymbol) In mcolSymbols
                    If oPair.Value.bHasBars Then colTrades.Add(NextTrade(oPair.Key, oPair.Value))
                Next
            End SyncLock
            For Each oTrade As Action(Of IOTRealTimeClient) In colTrades
                Notify(oTrade)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the price one step, books a trade of a random size around the average one, and
    ''' returns the OnFieldChange call with the fields of the symbol's mask. Prices are Double, the
    ''' trade size Integer, the day's volume Double and the trade time a Date. The spread of bid
    ''' and ask is half a step.
    ''' </summary>
    Private Shared Function NextTrade(ByVal nHandle As Integer, ByVal oSymbol As CFeedSymbol) As Action(Of IOTRealTimeClient)
        Dim colFields As New List(Of enuField)
        Dim colValues As New List(Of Object)

        With oSymbol
            Dim fPrice As Double = .fLast + .fStep * (2 * .oRandom.NextDouble() - 1)
            Dim nSize As Integer = CInt(Math.Max(1, Math.Round(.fTradeSize * (0.5 + .oRandom.NextDouble()))))
            If fPrice > 0 Then .fLast = fPrice
            If .fVolume = 0 Then
                .fOpen = .fLast
                .fHigh = .fLast
                .fLow = .fLast
            End If
            .fHigh = Math.Max(.fHigh, .fLast)
            .fLow = Math.Min(.fLow, .fLast)
            .fVolume += nSize

            Dim anField() As enuField = {enuField.enuFieldLast, enuField.enuFieldTradeSize, enuField.enuFieldVolume, enuField.enuFieldTradeTime, enuField.enuFieldBid, enuField.enuFieldAsk, _
                                         enuField.enuFieldOpen, enuField.enuFieldHigh, enuField.enuFieldLow, enuField.enuFieldPrevClose}
            Dim aoValue() As Object = {.fLast, nSize, .fVolume, Now, .fLast - .fStep / 4, .fLast + .fStep / 4, .fOpen, .fHigh, .fLow, .fPrevClose}
            For i As Integer = 0 To anField.Length - 1
                If (.nFields And anField(i)) <> 0 Then
                    colFields.Add(anField(i))
                    colValues.Add(aoValue(i))
                End If
            Next
        End With

        Dim anFields() As enuField = colFields.ToArray()
        Dim aoValues() As Object = colValues.ToArray()
        Return Sub(oClient) oClient.OnFieldChange(nHandle, CShort(anFields.Length), anFields, aoValues, False)
    End Function

    ''' <summary>
    ''' Calls every advised client, on the captured synchronization context when there is one.
    ''' </summary>
    Private Sub Notify(ByVal oCall As Action(Of IOTRealTimeClient))
        Dim aoClients() As IOTRealTimeClient
        Dim oContext As SynchronizationContext

        SyncLock moLock
            aoClients = mcolClients.Values.ToArray()
            oContext = moContext
        End SyncLock
        If oContext Is Nothing Then
            CallClients(aoClients, oCall)
        Else
            oContext.Post(Sub(oState) CallClients(aoClients, oCall), Nothing)
        End If
    End Sub

    Private Shared Sub CallClients(ByVal aoClients() As IOTRealTimeClient, ByVal oCall As Action(Of IOTRealTimeClient))
        For Each oClient As IOTRealTimeClient In aoClients
            Dim sNativeInfo As String = String.Empty
            Try
                oCall(oClient)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        Next
    End Sub

End Class
