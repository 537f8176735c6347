Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's test support: data sets made by the program, with no files, for the Test menu, and
''' the runner of the menu's runs (RunTests).
''' </summary>
<ComClass(CTestingClassId, CTestingInterfaceId)> _
Public Class CTesting
    Implements IOTTesting

    Friend Const TEST_COUNTRY As String = "US"
    Friend Const TEST_EXCHANGE As String = "NYSE"
    Friend Const STANDARD_GROUP As String = "All Symbols"
    Private Const FIRST_PRICE As Single = 100
    ''' <summary>
    ''' Bars of one leg of the zig-zag data set.
    ''' </summary>
    Private Const ZZ_LEG_BARS As Integer = 10

    Private moDP As IOTDP
    Private mbTesting As Boolean
    Private moGraphMgr As IOTGraphManager
    Private ReadOnly moRandom As New Random
    ''' <summary>
    ''' The tests RunTests runs, in order, each with whether it is to log an error.
    ''' </summary>
    Private ReadOnly mcolTests As New Generic.List(Of KeyValuePair(Of Action, Boolean))

    ''' <summary>
    ''' Fills oDP with nNumRec bars of the test exchange ending at its last trade date: data set
    ''' nDataSet seeds a random walk (the same walk for the same number), or, with bZZ, prices
    ''' that rise and fall by turns in legs of ZZ_LEG_BARS bars.
    ''' </summary>
    Public Sub CreateDataSet(ByVal nDataSet As Integer, ByVal oDP As IOTDP, ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bZZ As Boolean) Implements IOTTesting.CreateDataSet
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oMgr As VTExchangeMgr70.CTradePeriodMgr = CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr)
            Dim oTP As INSTradePeriodPC = oMgr.GetReference(String.Empty, TEST_COUNTRY, TEST_EXCHANGE, nPeriodicity, nCompression, enuNSTimeZone.enuTZEastern, Nothing)
            Dim oRandom As New Random(nDataSet)
            Dim dDate As Date = oTP.DateBarsAfter(oTP.MakeTradeDate(Now), 1 - nNumRec)
            Dim fClose As Single = FIRST_PRICE
            Dim fOpen, fHigh, fLow As Single

            For j As Integer = 0 To nNumRec - 1
                ' Opens a little off the close before, so that some bars gap.
                fOpen = fClose + CSng(oRandom.NextDouble - 0.5) / 2
                If bZZ Then
                    fClose = fOpen + If((j \ ZZ_LEG_BARS) Mod 2 = 0, 1, -1)
                Else
                    fClose = Math.Max(1, fOpen + CSng(oRandom.NextDouble - 0.5) * 2)
                End If
                fHigh = Math.Max(fOpen, fClose) + CSng(oRandom.NextDouble) / 2
                fLow = Math.Min(fOpen, fClose) - CSng(oRandom.NextDouble) / 2
                oDP.AddBar(dDate, oTP.ConvertDateToTBO(dDate), fOpen, fHigh, fLow, fClose, 1000 + oRandom.Next(1000), 0, False)
                dDate = oTP.NextTradeDate(dDate)
            Next j
            oMgr.FreeReference(oTP, Nothing)
            moDP = oDP
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The data set made last.
    ''' </summary>
    Public ReadOnly Property GetDP() As IOTDP Implements IOTTesting.GetDP
        Get
            Return moDP
        End Get
    End Property

    Public Function CheckMinBars(ByVal nNumBars As Integer, ByRef sError As String) As Boolean Implements IOTTesting.CheckMinBars
        If moDP Is Nothing OrElse moDP.NumRec < nNumBars Then
            sError = TL("At least %1 bars are needed", nNumBars)
            Return False
        End If
        Return True
    End Function

    Public Property Testing() As Boolean Implements IOTTesting.Testing
        Get
            Return mbTesting
        End Get
        Set(ByVal Value As Boolean)
            mbTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' Makes the profile sProfileName, a real-time one, of the symbols of the data store (of its
    ''' list sImportList), all in the group STANDARD_GROUP, each loading nNumBarsToLoad daily bars.
    ''' The store holds stocks only, so bFutures changes nothing.
    ''' </summary>
    Public Sub CreateStandardProfile(ByVal sProfileName As String, ByVal bFutures As Boolean, ByVal sImportList As String, ByVal nNumBarsToLoad As Integer) Implements IOTTesting.CreateStandardProfile
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lNumSymbols As Integer
            Dim nNumFields As Short
            Dim asCaption() As String = Nothing
            Dim anType() As enuFieldType = Nothing
            Dim avInfo(,) As Object = Nothing

            goGlobals.goLoadSave.GetSymbols(sImportList, lNumSymbols, nNumFields, asCaption, anType, avInfo)
            Dim oProfile As CProfile = CProfile.Create(CProfile.PathOf(sProfileName), enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1, nNumBarsToLoad)
            For l As Integer = 0 To lNumSymbols - 1
                ' The store's fields: symbol, country, exchange.
                oProfile.AddSymbol(CStr(avInfo(l, 0)), CStr(avInfo(l, 1)), CStr(avInfo(l, 2)), enuSymbolType.enuSymbolTypeStock, CStr(avInfo(l, 0)), STANDARD_GROUP)
            Next l
            oProfile.Close()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a test for RunTests; bLogsError for a test of the error handling, which is to log an
    ''' error.
    ''' </summary>
    Friend Sub AddTest(ByVal oTest As Action, ByVal bLogsError As Boolean)
        mcolTests.Add(New KeyValuePair(Of Action, Boolean)(oTest, bLogsError))
    End Sub

    ''' <summary>
    ''' Runs the tests added, one after another, in testing mode. A test fails when it raises, or
    ''' when it logs an error (a test of the error handling: when it logs none); sResults gets a
    ''' line for each failure, named by the test's member. True when none failed.
    ''' </summary>
    Public Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean Implements IOTTesting.RunTests
        Dim sFailure As String

        sResults = String.Empty
        nFailedTests = 0
        mbTesting = True
        Try
            For Each oTest As KeyValuePair(Of Action, Boolean) In mcolTests
                sFailure = RunTest(oTest.Key, oTest.Value)
                If sFailure.Length > 0 Then
                    nFailedTests += 1
                    sResults &= If(sResults.Length = 0, String.Empty, vbCrLf) & oTest.Key.Method.Name & ": " & sFailure
                End If
            Next
        Finally
            mbTesting = False
        End Try
        Return nFailedTests = 0
    End Function

    ''' <summary>
    ''' Runs one test; what went wrong, or an empty string.
    ''' </summary>
    Private Function RunTest(ByVal oTest As Action, ByVal bLogsError As Boolean) As String
        Dim sNativeInfo As String = String.Empty

        modOTError.ResetError()
        Try
            oTest()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Return TL("raised %1", ex.Message)
        End Try
        If modOTError.ErrorOccurred() = bLogsError Then Return String.Empty
        Return If(bLogsError, TL("logged no error"), TL("logged an error"))
    End Function

    ''' <summary>
    ''' Writes the bars of oDP to the log, a line a bar, under sSymbol.
    ''' </summary>
    Public Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String) Implements IOTTesting.DumpData
        Dim sNativeInfo As String = String.Empty
        Try
            modOTError.Log("{0}: {1} bars", sSymbol, oDP.NumRec)
            For j As Integer = 0 To oDP.NumRec - 1
                modOTError.Log("{0} {1}: {2} O {3} H {4} L {5} C {6} V {7}", sSymbol, j, oDP.Date(j), oDP.Open(j), oDP.High(j), oDP.Low(j), oDP.Close(j), oDP.Volume(j))
            Next j
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The data of the focus list's symbols (the world of the profile open, in its order) in the
    ''' periodicity and compression asked for; a symbol that does not load them is left out.
    ''' </summary>
    Public Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef nNumSymbols As Integer) Implements IOTTesting.GetFocusListData
        Dim colDP As New Generic.List(Of IOTDP)
        Dim oWorld As CWorld = CType(goWorld, CWorld)

        If Not oWorld Is Nothing Then
            For j As Integer = 0 To oWorld.NumSymbols - 1
                Dim oDP As IOTDP = oWorld.SymbolData(j).DP(nPeriodicity, nCompression)
                If Not oDP Is Nothing Then colDP.Add(oDP)
            Next j
        End If
        aoDP = colDP.ToArray
        nNumSymbols = colDP.Count
    End Sub

    ''' <summary>
    ''' A system plot named sPlotName of oDP, made by the graph manager oGraphMgr (a chart), which
    ''' GetGraphManager gives from then on.
    ''' </summary>
    Public Function CreatePlot(ByVal sPlotName As String, ByVal oDP As IOTDP, ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx Implements IOTTesting.CreatePlot
        moGraphMgr = oGraphMgr
        Return oGraphMgr.CreateSystemPlot(oDP, oDP.Periodicity, oDP.Compression, sPlotName, sPlotName, enuPlotType.enuPlotTypeSystem, String.Empty, Nothing)
    End Function

    ''' <summary>
    ''' The graph manager of the plot made last.
    ''' </summary>
    Public ReadOnly Property GetGraphManager() As IOTGraphManager Implements IOTTesting.GetGraphManager
        Get
            Return moGraphMgr
        End Get
    End Property

    ''' <summary>
    ''' A symbol of the focus list (the world of the profile open) picked at random; False when
    ''' the list is empty.
    ''' </summary>
    Public Function FLRandomSymbol(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nType As enuSymbolType) As Boolean Implements IOTTesting.FLRandomSymbol
        Dim oWorld As CWorld = CType(goWorld, CWorld)

        If oWorld Is Nothing OrElse oWorld.NumSymbols = 0 Then Return False
        Dim oData As VTProcess70.CRTData = oWorld.SymbolData(moRandom.Next(oWorld.NumSymbols))
        sSymbol = oData.Symbol
        sCountry = oData.Country
        sExchange = oData.Exchange
        nType = oData.SymbolType
        Return True
    End Function

End Class
