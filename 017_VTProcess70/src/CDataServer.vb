Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The data server: one CRTData a symbol, counted by reference, loaded from the program's data
''' store (goGlobals.goLoadSave); while the real-time feed is connected, it opens the symbols'
''' handles on the feed, asks it for bars and hands its quotes and bars on to the symbols.
''' </summary>
Public Class CDataServer
    Implements IOTRealTimeClient

    ''' <summary>
    ''' Keeps one CRTData per symbol key, shared by everyone who asks for it and counted by
    ''' reference, and ties it to the real-time feed. GetReference and its overloads create or reuse
    ''' the data under a lock. FreeReference releases it, and at the last reference saves it, closes
    ''' its feed handle and disposes it. Connect registers this object as the feed's client and
    ''' restarts every symbol held; the feed's callbacks then reach a symbol through its handle. Bar
    ''' requests are timed and checked on each new request, so a load that never ends gets a timeout
    ''' error.
    ''' </summary>
    Private Const DEFAULT_TIMEOUT As Integer = 30

    ''' <summary>
    ''' Maps the symbol key from Key to its data, ignoring case. It is locked on itself wherever it
    ''' is read or changed.
    ''' </summary>
    Private ReadOnly mcolData As New Generic.Dictionary(Of String, CRTData)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Maps a feed handle to the data it belongs to. An entry lives from OpenHandle to CloseHandle.
    ''' </summary>
    Private ReadOnly mcolHandles As New Generic.Dictionary(Of Integer, CRTData)
    ''' <summary>
    ''' Holds the time each pending bar request was registered by AddTimeOut. An entry is cleared by
    ''' end of data, by a timeout, or when the handle closes.
    ''' </summary>
    Private ReadOnly mcolTimeOuts As New Generic.Dictionary(Of CRTData, Date)
    Private moFeed As IOTRealTimeV2
    ''' <summary>
    ''' Returned by Advise and needed by Unadvise in Disconnect.
    ''' </summary>
    Private mlCookie As Integer
    Private mnTimeout As Integer = DEFAULT_TIMEOUT

    Public Sub New()
        ' Creating a data server replaces the global COT, seasonality and security objects with
        ' new ones.
        goCOTData = New CCOTData
        goSeasonality = New CSeasonality
        goSecurity = New CSecurity
    End Sub

    Private Shared Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        ' Example: IBM, US, NYSE and a type whose value is 1 give IBM|US|NYSE|1. With the map's
        ' comparer, ibm finds the same entry.
        Return sSymbol & "|" & sCountry & "|" & sExchange & "|" & CInt(nSymbolType)
    End Function

#Region " References "

    Public Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify) As CRTData
        Return GetReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, oNotify, Nothing)
    End Function

    ''' <summary>
    ''' The symbol's data, made at the first reference; oNotify and oNotifyTicks are told of its
    ''' changes and trades until the reference is freed.
    ''' </summary>
    Public Function GetReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As CRTData
        Return GetReferenceVT(sSymbol, String.Empty, sCountry, sExchange, String.Empty, nSymbolType, False, False, oNotify, oNotifyTicks)
    End Function

    ''' <summary>
    ''' As GetReferenceEx, with the symbol's name and group; bAllSessions takes the bars of all
    ''' the exchange's sessions, bStartRT starts its real-time updates at once.
    ''' </summary>
    Public Function GetReferenceVT(ByVal sSymbol As String, ByVal sName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sGroup As String, ByVal nSymbolType As enuSymbolType, ByVal bAllSessions As Boolean, ByVal bStartRT As Boolean, ByVal oNotify As IOTDataNotify, Optional ByVal oNotifyTicks As IOTDataNotifyTicks = Nothing) As CRTData
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oRTData As CRTData = Nothing
            Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
            SyncLock mcolData
                ' The lookup and the insert share one lock, so two callers asking at once for the
                ' same new symbol get the same object.
                If Not mcolData.TryGetValue(sKey, oRTData) Then
                    oRTData = New CRTData(sSymbol, sName, sCountry, sExchange, sGroup, nSymbolType, goGlobals.goLoadSave)
                    ' AllSessions, name and group are taken only when the data is made. Later
                    ' references with other values get the existing data unchanged.
                    oRTData.AllSessions = bAllSessions
                    mcolData.Add(sKey, oRTData)
                End If
            End SyncLock
            ' The count goes up outside the lock, after the data is already in the map.
            oRTData.AddReference(oNotify, oNotifyTicks)
            If bStartRT Then oRTData.StartRT(True)
            Return oRTData
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Frees a reference; the last one saves what the feed brought, closes the symbol's handle
    ''' and frees its data.
    ''' </summary>
    Public Sub FreeReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oRTData As CRTData = TryCast(oData, CRTData)
            ' Data not made by this server is ignored.
            If oRTData Is Nothing Then Exit Sub
            ' FreeReference returns the count left. While other holders remain, the data stays in
            ' the map and on the feed.
            If oRTData.FreeReference(oNotify, TryCast(oNotify, IOTDataNotifyTicks)) > 0 Then Exit Sub
            SyncLock mcolData
                ' The entry leaves the map before saving and disposal. A new request for the key
                ' meanwhile therefore makes fresh data instead of getting this object.
                mcolData.Remove(Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType))
            End SyncLock
            CType(oRTData, IOTRTData).SaveData()
            ' bSendClose True also tells the feed, when one is connected, to stop sending for this
            ' handle.
            CloseHandle(oRTData, True)
            CType(oRTData, IOTRTData).Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Whether the server holds the symbol's data.
    ''' </summary>
    Public Function Exists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        SyncLock mcolData
            Return mcolData.ContainsKey(Key(sSymbol, sCountry, sExchange, nSymbolType))
        End SyncLock
    End Function

#End Region

#Region " The feed "

    ''' <summary>
    ''' Connects the real-time feed and starts the updates of every symbol held.
    ''' </summary>
    Public Sub Connect(ByVal oFeed As IOTRealTimeV2, ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Any earlier feed is disconnected first, which saves and closes the symbols on it.
            If Not moFeed Is Nothing Then Disconnect()
            moFeed = oFeed
            ' Advise registers this object for the callbacks below before Initialize connects.
            mlCookie = moFeed.Advise(Me, 0)
            ' CShort throws OverflowException for a Timeout above 32767, so Timeout must fit in a
            ' Short.
            moFeed.Initialize(sHost, sUser, sPassword, CShort(mnTimeout))
            ' Each symbol already held is reset and restarted on the new feed.
            For Each oRTData As CRTData In DataHeld()
                oRTData.Reset()
                oRTData.StartRT(True)
            Next oRTData
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the real-time updates: saves what the feed brought, closes the handles and the feed.
    ''' Does nothing while no feed is connected.
    ''' </summary>
    Public Sub Disconnect()
        Dim sNativeInfo As String = String.Empty
        Try
            If moFeed Is Nothing Then Exit Sub
            ' The handles are closed while moFeed is still set, so CloseSymbol reaches the feed
            ' for each one.
            For Each oRTData As CRTData In DataHeld()
                CType(oRTData, IOTRTData).SaveData()
                CloseHandle(oRTData, True)
            Next oRTData
            moFeed.Unadvise(mlCookie)
            moFeed.Terminate()
            moFeed = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Function DataHeld() As CRTData()
        SyncLock mcolData
            ' A copy is returned so callers loop without holding the lock, and references made or
            ' freed meanwhile don't disturb the loop.
            Return New Generic.List(Of CRTData)(mcolData.Values).ToArray
        End SyncLock
    End Function

    Public ReadOnly Property RTConnected(ByVal nService As enuService) As Boolean
        Get
            ' False while no feed is set, without asking the feed.
            Return Not moFeed Is Nothing AndAlso moFeed.Connected(nService)
        End Get
    End Property

    ''' <summary>
    ''' End of day: no live quotes come, the bars saved are the data.
    ''' </summary>
    Public ReadOnly Property EOD() As Boolean
        Get
            ' With no feed set this is always True.
            Return Not RTConnected(enuService.enuServiceAll)
        End Get
    End Property

    ''' <summary>
    ''' Seconds a request for bars may take.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return mnTimeout
        End Get
        Set(ByVal Value As Integer)
            mnTimeout = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens the symbol's handle on the connected feed.
    ''' </summary>
    Public Sub OpenHandle(ByVal oRTData As CRTData, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        ' Nothing happens without a feed or when the data already has a handle, so a second call
        ' doesn't open another handle.
        If moFeed Is Nothing OrElse oRTData.Handle <> 0 Then Exit Sub
        Dim nHandle As Integer = moFeed.OpenSymbol(sSymbol, sCountry, sExchange, nSymbolType, oRTData.AllSessions)
        ' A zero handle from the feed means nothing opened. The data keeps handle 0 and isn't
        ' listed.
        If nHandle = 0 Then Exit Sub
        SyncLock mcolHandles
            ' The handle is listed before it is stored on the data, so callbacks for it already
            ' find the data.
            mcolHandles(nHandle) = oRTData
        End SyncLock
        oRTData.Handle = nHandle
        oRTData.SetFieldInterest()
    End Sub

    ''' <summary>
    ''' Closes the symbol's handle; bSendClose tells the feed.
    ''' </summary>
    Public Sub CloseHandle(ByVal oRTData As CRTData, ByVal bSendClose As Boolean)
        Dim nHandle As Integer = oRTData.Handle
        ' Handle 0 means no open handle, so closing twice does nothing.
        If nHandle = 0 Then Exit Sub
        SyncLock mcolHandles
            mcolHandles.Remove(nHandle)
        End SyncLock
        mcolTimeOuts.Remove(oRTData)
        ' Resetting the handle to 0 lets OpenHandle open a new one later.
        oRTData.Handle = 0
        ' With bSendClose False or no feed, only the local records are cleared.
        If bSendClose AndAlso Not moFeed Is Nothing Then moFeed.CloseSymbol(nHandle)
    End Sub

    Public WriteOnly Property FieldInterest(ByVal nHandle As Integer) As enuField
        Set(ByVal Value As enuField)
            ' Without a feed the setting is dropped, not kept for later.
            If Not moFeed Is Nothing Then moFeed.RequestFields(nHandle) = Value
        End Set
    End Property

    ''' <summary>
    ''' Asks the feed for a symbol's bars; a request not answered in Timeout seconds gives the
    ''' symbol a "no data" error.
    ''' </summary>
    Public Sub RequestData(ByVal oRTData As CRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nNumRecs As Integer)
        ' Late requests are checked on every call, even when this one sends nothing.
        CheckTimeOuts()
        ' Nothing is sent without a feed or an open handle. The request isn't timed here;
        ' AddTimeOut does that.
        If moFeed Is Nothing OrElse oRTData.Handle = 0 Then Exit Sub
        moFeed.RequestData(oRTData.Handle, dStartDate, dEndDate, nNumRecs, nPeriodicity, nCompression, nCompression, oRTData.AllSessions)
    End Sub

    Public Sub AddTimeOut(ByVal oRTData As CRTData)
        SyncLock mcolTimeOuts
            ' Adding the same data again restarts its clock.
            mcolTimeOuts(oRTData) = Now
        End SyncLock
    End Sub

    Private Sub CheckTimeOuts()
        Dim aoLate As New Generic.List(Of CRTData)
        SyncLock mcolTimeOuts
            For Each oPair As Generic.KeyValuePair(Of CRTData, Date) In mcolTimeOuts
                ' Late means more than mnTimeout seconds since AddTimeOut, with the load not done.
                ' Example: added at 10:00:00 with 30 seconds, it isn't late at 10:00:30 and is
                ' late at 10:00:31. Entries whose load is done stay until end of data or
                ' CloseHandle removes them.
                If Now.Subtract(oPair.Value).TotalSeconds > mnTimeout AndAlso Not oPair.Key.DataLoadDone Then aoLate.Add(oPair.Key)
            Next oPair
            ' Late entries are removed after the scan, since the dictionary can't change while it
            ' is enumerated.
            For Each oRTData As CRTData In aoLate
                mcolTimeOuts.Remove(oRTData)
            Next oRTData
        End SyncLock
        ' Errors are raised after the lock is released, so the symbols' error handling runs
        ' without holding it. Each late request is reported once, because its entry is already
        ' gone.
        For Each oRTData As CRTData In aoLate
            oRTData.OnSymbolError(enuErrorCode.enuErrorConnectTimeout)
        Next oRTData
    End Sub

    Private Function DataOfHandle(ByVal lSymbolHandle As Integer) As CRTData
        Dim oRTData As CRTData = Nothing
        SyncLock mcolHandles
            ' A handle not listed, such as one already closed, gives Nothing, and the callbacks
            ' below then drop the report.
            mcolHandles.TryGetValue(lSymbolHandle, oRTData)
        End SyncLock
        Return oRTData
    End Function

#End Region

#Region " IOTRealTimeClient: what the feed reports "

    Private Sub OnLogon(ByVal nErrCode As enuErrorCode) Implements IOTRealTimeClient.OnLogon
        modOTError.Log("Data server: logon {0}", nErrCode)
    End Sub

    Private Sub OnDisconnect(ByVal nErrCode As enuErrorCode) Implements IOTRealTimeClient.OnDisconnect
        modOTError.Log("Data server: disconnected {0}", nErrCode)
    End Sub

    Private Sub OnConnect() Implements IOTRealTimeClient.OnConnect
        modOTError.Log("Data server: connected")
    End Sub

    Private Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anArrFields() As enuField, ByVal aoArrvalues() As Object, ByVal bCorrection As Boolean) Implements IOTRealTimeClient.OnFieldChange
        Dim oRTData As CRTData = DataOfHandle(lSymbolHandle)
        If Not oRTData Is Nothing Then oRTData.OnFieldChange(nNumFields, anArrFields, aoArrvalues, bCorrection)
    End Sub

    Private Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adArrDateTime() As Double, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean) Implements IOTRealTimeClient.OnDataChange
        Dim oRTData As CRTData = DataOfHandle(lSymbolHandle)
        If oRTData Is Nothing Then Exit Sub
        ' The array has at least one element. With nNumRecs 0 it holds one default date and the
        ' loop below doesn't run.
        Dim adDateTime(Math.Max(nNumRecs, 1) - 1) As Date
        For j As Integer = 0 To nNumRecs - 1
            ' The feed sends OLE Automation dates as doubles, and FromOADate turns them into Date
            ' values.
            adDateTime(j) = Date.FromOADate(adArrDateTime(j))
        Next j
        If bEndOfData Then
            ' End of data answers the pending request, so it can no longer time out.
            SyncLock mcolTimeOuts
                mcolTimeOuts.Remove(oRTData)
            End SyncLock
        End If
        oRTData.OnDataChange(nPeriodicity, nCompression, nNumRecs, adDateTime, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, bEndOfData, bCorrection)
    End Sub

    Private Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode) Implements IOTRealTimeClient.OnSymbolError
        Dim oRTData As CRTData = DataOfHandle(lSymbolHandle)
        If Not oRTData Is Nothing Then oRTData.OnSymbolError(nErrCode)
    End Sub

    Private Sub OnStatusMessage(ByVal sMessage As String) Implements IOTRealTimeClient.OnStatusMessage
        modOTError.Log("Data server: {0}", sMessage)
    End Sub

    Private Sub OnUserMessage(ByVal sMessage As String) Implements IOTRealTimeClient.OnUserMessage
        modOTError.Log("Data server: {0}", sMessage)
    End Sub

    Private Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String) Implements IOTRealTimeClient.OnError
        modOTError.Log("Data server: error {0} {1} ({2})", nErrCode, sErrDesc, sSource)
    End Sub

    Private Sub OnTimeSinceLastUpdate(ByVal lNumSeconds As Integer) Implements IOTRealTimeClient.OnTimeSinceLastUpdate
        ' Dropped while no process object is set.
        If Not goProcess Is Nothing Then goProcess.RTTimeSinceLastUpdate(lNumSeconds)
    End Sub

    ''' <summary>
    ''' The feed corrected a symbol's bars: the symbol asks for them again.
    ''' </summary>
    Private Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTRealTimeClient.OnServerCorrection
        Dim oRTData As CRTData = Nothing
        SyncLock mcolData
            mcolData.TryGetValue(Key(sSymbol, sCountry, sExchange, nSymbolType), oRTData)
        End SyncLock
        ' The request starts at the DP's first bar date, so the whole range held is asked for
        ' again. Unknown symbols are ignored.
        If Not oRTData Is Nothing Then oRTData.RequestMissingDataEx(nPeriodicity, nCompression, oRTData.DPObject(nPeriodicity, nCompression).Date(0))
    End Sub

#End Region

End Class
