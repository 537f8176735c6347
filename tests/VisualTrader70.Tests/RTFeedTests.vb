Imports System.Threading
Imports RTFeed
Imports VTBase70
Imports Xunit

Public Class RTFeedTests

    ''' <summary>
    ''' The store holds 20 daily bars of IBM, closes 100 to 104 over and over, the last 104; every
    ''' other symbol has none.
    ''' </summary>
    Private Class CBarStore
        Implements INSLoadSave

        Public Function LoadData(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sPath As String, nProfileMode As enuProfileMode, lMaxNumRec As Integer, dMarketDate As Date, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer Implements INSLoadSave.LoadData
            If sSymbol <> "IBM" OrElse nPeriodicity <> enuPeriodicity.enuPeriodDaily Then Return 0
            ReDim adDate(19), afOpen(19), afHigh(19), afLow(19), afClose(19), afVolume(19), afOpenInt(19)
            For i As Integer = 0 To 19
                adDate(i) = #3/1/2024#.AddDays(i)
                afClose(i) = 100 + i Mod 5
                afOpen(i) = afClose(i) - 0.5F
                afHigh(i) = afClose(i) + 1
                afLow(i) = afClose(i) - 1
                afVolume(i) = 40000
            Next
            Return 20
        End Function

        Public Sub Initialize() Implements INSLoadSave.Initialize
        End Sub
        Public Sub Terminate() Implements INSLoadSave.Terminate
        End Sub
        Public ReadOnly Property VendorName As String Implements INSLoadSave.VendorName
        Public ReadOnly Property [ReadOnly] As Boolean Implements INSLoadSave.ReadOnly
        Public ReadOnly Property DirectoryBased As Boolean Implements INSLoadSave.DirectoryBased
        Default Public ReadOnly Property IsInstalled(nSymbolType As enuSymbolType, bFuzzyAnswer As Boolean) As Boolean Implements INSLoadSave.IsInstalled
            Get
                Return True
            End Get
        End Property
        Public Function VendorSymbol(sOTSymbol As String, sCountry As String, sOTExchange As String, nSymbolType As enuSymbolType) As String Implements INSLoadSave.VendorSymbol
            Return sOTSymbol
        End Function
        Public Function ValidPath(sPath As String) As Boolean Implements INSLoadSave.ValidPath
            Return True
        End Function
        Public ReadOnly Property FullPath(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sPath As String, nPeriodicity As enuPeriodicity, nCompression As Short) As String Implements INSLoadSave.FullPath
            Get
                Return sPath
            End Get
        End Property
        Public Function SaveData(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sName As String, sPath As String, nProfileMode As enuProfileMode, nPeriodicity As enuPeriodicity, nCompression As Short, bAppend As Boolean, lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, nBarsSaved As Integer) As Integer Implements INSLoadSave.SaveData
            Throw New NotSupportedException()
        End Function
        Public Sub DeleteSymbol(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sPath As String, nProfileMode As enuProfileMode, nPeriodicity As enuPeriodicity, nCompression As Short, bRefresh As Boolean) Implements INSLoadSave.DeleteSymbol
        End Sub
        Public Sub DeleteAllData(nProfileMode As enuProfileMode) Implements INSLoadSave.DeleteAllData
        End Sub
        Public Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String) Implements INSLoadSave.GetCountries
        End Sub
        Public Sub GetLists(nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String) Implements INSLoadSave.GetLists
        End Sub
        Public Sub GetSymbols(sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object) Implements INSLoadSave.GetSymbols
        End Sub
        Public Function GetSymbolInfo(sPath As String, sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean Implements INSLoadSave.GetSymbolInfo
            Return False
        End Function
        Public Sub Refresh(nSymbolType As enuSymbolType) Implements INSLoadSave.Refresh
        End Sub
        Public Function GetOtherFormat(sFormatName As String) As INSLoadSave Implements INSLoadSave.GetOtherFormat
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Records the prices of the ticks and the symbol errors.
    ''' </summary>
    Private Class CFeedClient
        Implements IOTRealTimeClient

        Public ReadOnly colPrices As New List(Of Double)
        Public nErrorHandle As Integer
        Public nErrorCode As enuErrorCode

        Public Sub OnFieldChange(lSymbolHandle As Integer, nNumFields As Short, anArrFields() As enuField, aoArrvalues() As Object, bCorrection As Boolean) Implements IOTRealTimeClient.OnFieldChange
            SyncLock colPrices
                colPrices.Add(CDbl(aoArrvalues(Array.IndexOf(anArrFields, enuField.enuFieldLast))))
            End SyncLock
        End Sub
        Public Sub OnSymbolError(lSymbolHandle As Integer, nErrCode As enuErrorCode) Implements IOTRealTimeClient.OnSymbolError
            nErrorHandle = lSymbolHandle
            nErrorCode = nErrCode
        End Sub

        Public Sub OnLogon(nErrCode As enuErrorCode) Implements IOTRealTimeClient.OnLogon
        End Sub
        Public Sub OnDisconnect(nErrCode As enuErrorCode) Implements IOTRealTimeClient.OnDisconnect
        End Sub
        Public Sub OnConnect() Implements IOTRealTimeClient.OnConnect
        End Sub
        Public Sub OnDataChange(lSymbolHandle As Integer, nPeriodicity As enuPeriodicity, nCompression As Short, nNumRecs As Integer, adArrDateTime() As Double, afOpen() As Single, afHigh() As Single, afLow() As Single, afClose() As Single, afVolume() As Single, afOpenInt() As Single, bEndOfData As Boolean, bCorrection As Boolean) Implements IOTRealTimeClient.OnDataChange
        End Sub
        Public Sub OnStatusMessage(sMessage As String) Implements IOTRealTimeClient.OnStatusMessage
        End Sub
        Public Sub OnUserMessage(sMessage As String) Implements IOTRealTimeClient.OnUserMessage
        End Sub
        Public Sub OnError(nErrCode As enuErrorCode, sErrDesc As String, sSource As String) Implements IOTRealTimeClient.OnError
        End Sub
        Public Sub OnTimeSinceLastUpdate(lNumSeconds As Integer) Implements IOTRealTimeClient.OnTimeSinceLastUpdate
        End Sub
        Public Sub OnServerCorrection(sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sSymbol As String, nPeriodicity As enuPeriodicity, nCompression As Short) Implements IOTRealTimeClient.OnServerCorrection
        End Sub
    End Class

    <Fact>
    Public Sub TicksWalkFromTheLastCloseAndASymbolWithoutBarsGetsAnError()
        Dim oSavedContext As SynchronizationContext = SynchronizationContext.Current
        Dim oFeed As New CRTFeed(New CBarStore())
        Dim oRecorder As New CFeedClient()
        Dim aPrices() As Double

        ' Without a synchronization context the feed calls back from its timer's thread.
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            oFeed.Advise(oRecorder, 0)
            Dim nHandle As Integer = oFeed.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, False)
            oFeed.Initialize("", "", "", 10)
            Assert.True(oFeed(enuService.enuServiceQuotes))
            Dim dUntil As Date = Now.AddSeconds(5)
            Do While oRecorder.colPrices.Count < 2 AndAlso Now < dUntil
                Thread.Sleep(50)
            Loop
            oFeed.Terminate()
            SyncLock oRecorder.colPrices
                aPrices = oRecorder.colPrices.ToArray()
            End SyncLock

            Assert.True(aPrices.Length >= 2, "ticks: " & aPrices.Length)
            Assert.NotEqual(aPrices(0), aPrices(1))
            ' A few steps of an eighth of the daily range stay well within 4% of the last close, 104.
            For Each fPrice As Double In aPrices
                Assert.InRange(fPrice, 100.0, 108.0)
            Next
            Assert.False(oFeed(enuService.enuServiceQuotes))

            Dim nMissing As Integer = oFeed.OpenSymbol("NOBARS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, False)
            Assert.NotEqual(nHandle, nMissing)
            Assert.Equal(nMissing, oRecorder.nErrorHandle)
            Assert.Equal(enuErrorCode.enuErrorInvalidSymbol, oRecorder.nErrorCode)
        Finally
            SynchronizationContext.SetSynchronizationContext(oSavedContext)
        End Try
    End Sub

End Class
