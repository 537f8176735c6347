Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's price data: the data store (the source chosen in Edit > Data settings, "CSV" by
''' default), the data server of the process library and the real-time feed; Tools > Initialize
''' Datafeed / Disconnect, Test > Data feeds, File > Import Data.
''' </summary>
Partial Public Class CCoreLib

    Private Const INI_SECTION_DATA As String = "Data"
    Private Const INI_ITEM_DATA_SOURCE As String = "Source"
    Private Const INI_ITEM_CSV_FOLDER As String = "CSV Folder"
    Private Const DEFAULT_DATA_SOURCE As String = "CSV"
    Private Const PROFILE_STANDARD As String = "Standard"
    Friend Const TEST_SYMBOL As String = "TESTDATA"
    ''' <summary>
    ''' Seconds Test > Data feeds waits for ticks.
    ''' </summary>
    Private Const FEED_TEST_SECONDS As Integer = 15
    Private Const FEED_TEST_TICKS As Integer = 3

    ''' <summary>
    ''' Counts the trades of the feed that a symbol's data reports.
    ''' </summary>
    Private Class CTickCounter
        Implements IOTDataNotifyTicks

        Public nTrades As Integer
        Public fLastPrice As Single

        Public Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date) Implements IOTDataNotifyTicks.NotifyTrades
            nTrades += afTicks.Length
            fLastPrice = afTicks(afTicks.Length - 1)
        End Sub

        Public ReadOnly Property Name() As String Implements IOTDataNotifyTicks.Name
            Get
                Return "Test > Data feeds"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Sets up the data: the store of the data source, the world of the standard (real-time)
    ''' profile, and the process library's data and analysis servers, which report to this core.
    ''' </summary>
    Private Sub InitializeData()
        SetDataStore(goGlobals.goIni.LoadData(INI_SECTION_DATA, INI_ITEM_DATA_SOURCE, DEFAULT_DATA_SOURCE), goGlobals.goIni.LoadData(INI_SECTION_DATA, INI_ITEM_CSV_FOLDER, Path.Combine(msAppPath, "Data", "CSV")))
        InitializeOptions()
        InitializeGroups()
        goWorld = New CWorld(PROFILE_STANDARD, enuProfileMode.enuRT)
        VTProcess70.goOTProcessCallback = Me
        VTProcess70.goProcess = Me
        VTProcess70.goDataServer = New VTProcess70.CDataServer
        VTProcess70.goAnalyzeServer = New VTProcess70.CAnalyzeServer
        InitializeMap()
        ' The form on this, the user-interface thread, that the analysis hands its notices to.
        VTProcess70.gfrmThreadSynch = New Form
        InitializeLists()
        InitializeBrokerage()
    End Sub

    ''' <summary>
    ''' The CSV store in sFolder, and the store the data loads through: that of sSource (Nothing
    ''' for a source that has none here).
    ''' </summary>
    Private Sub SetDataStore(ByVal sSource As String, ByVal sFolder As String)
        Dim oCSV As New FenreTec.CLoadSaveCSV(sFolder)
        oCSV.Initialize()
        goGlobals.goLSCSVData = oCSV
        goGlobals.goLoadSave = oCSV.GetOtherFormat(sSource)
    End Sub

    ''' <summary>
    ''' Tools > Initialize Datafeed: connects the real-time feed, which starts the updates of the
    ''' symbols loaded.
    ''' </summary>
    Public Sub mnuToolsInitializeDatafeedClick() Implements IVTMDIMain.mnuToolsInitializeDatafeedClick
        Dim sNativeInfo As String = String.Empty
        Try
            VTProcess70.goDataServer.Connect(New RTFeed.CRTFeed(goGlobals.goLoadSave), String.Empty, String.Empty, String.Empty)
            modOTError.Log("Datafeed: connected {0}", VTProcess70.goDataServer.RTConnected(enuService.enuServiceAll))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Tools > Disconnect: ends the real-time updates.
    ''' </summary>
    Public Sub mnuToolsDisconnectClick() Implements IVTMDIMain.mnuToolsDisconnectClick
        VTProcess70.goDataServer.Disconnect()
        modOTError.Log("Datafeed: connected {0}", VTProcess70.goDataServer.RTConnected(enuService.enuServiceAll))
    End Sub

    ''' <summary>
    ''' Test > Data feeds: loads the test symbol's daily and 15-minute bars through its data from
    ''' the store (written first from the test data set when missing), connects the feed, waits
    ''' for ticks and reports bars loaded and ticks taken per periodicity.
    ''' </summary>
    Public Sub mnuTestDataFeedsClick() Implements IVTMDIMain.mnuTestDataFeedsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim anPeriodicity() As enuPeriodicity = {enuPeriodicity.enuPeriodDaily, enuPeriodicity.enuPeriodMinutes}
            Dim anCompression() As Short = {1, 15}
            Dim bConnected As Boolean = VTProcess70.goDataServer.RTConnected(enuService.enuServiceAll)
            Dim oCounter As New CTickCounter
            Dim sResult As String

            For j As Integer = 0 To anPeriodicity.Length - 1
                WriteTestData(anPeriodicity(j), anCompression(j))
            Next j

            Dim oRTData As VTProcess70.CRTData = VTProcess70.goDataServer.GetReferenceEx(TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, Nothing, oCounter)
            For j As Integer = 0 To anPeriodicity.Length - 1
                oRTData.AddPCToLoad(anPeriodicity(j), anCompression(j), TEST_DATA_BARS)
            Next j
            oRTData.LoadData(String.Empty, 0)
            If Not bConnected Then mnuToolsInitializeDatafeedClick()
            oRTData.StartRT(True)

            Dim dEnd As Date = Now.AddSeconds(FEED_TEST_SECONDS)
            Do While oCounter.nTrades < FEED_TEST_TICKS AndAlso Now < dEnd
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop

            sResult = TL("%1 ticks received, last %2", oCounter.nTrades, oCounter.fLastPrice)
            For j As Integer = 0 To anPeriodicity.Length - 1
                Dim oDP As IOTDP = oRTData.DP(anPeriodicity(j), anCompression(j))
                sResult &= vbCrLf & TL("%1: %2 bars loaded, forming bar %3 closes at %4", CPeriod.GetDescription(anPeriodicity(j), anCompression(j), CPeriod.enuCPeriodDescription.enuRegular), oDP.NumRec, oDP.Date(oDP.NumRec - 1), oDP.Close(oDP.NumRec - 1))
            Next j
            VTProcess70.goDataServer.FreeReference(oRTData, Nothing)
            If Not bConnected Then mnuToolsDisconnectClick()

            ReportTest(TL("Data feeds"), sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Const TEST_DATA_BARS As Integer = 200

    ''' <summary>
    ''' Writes the test data set of a periodicity/compression to the store for the test symbol,
    ''' unless the store holds its bars already.
    ''' </summary>
    Private Sub WriteTestData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim oStore As INSLoadSave = goGlobals.goLoadSave
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim dLastUpdated As Date

        If oStore.LoadData(TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, String.Empty, goWorld.ProfileMode, 0, Nothing, nPeriodicity, nCompression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated) > 0 Then Exit Sub
        Dim oDP As VTVotingEngine70.CDP = TestDataSet(nPeriodicity, nCompression, Nothing, TEST_DATA_BARS)
        oStore.SaveData(TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, TEST_SYMBOL, String.Empty, goWorld.ProfileMode, nPeriodicity, nCompression, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)
    End Sub

    Public Sub mnuTestErrorHandlingLoadSaveSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingLoadSaveSolvedClick
        CType(goGlobals.goLSCSVData, FenreTec.CLoadSaveCSV).TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingLoadSaveUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingLoadSaveUnsolvedClick
        CType(goGlobals.goLSCSVData, FenreTec.CLoadSaveCSV).TestErrorHandling(False)
    End Sub

    ''' <summary>
    ''' Edit > Data settings: the data source and the CSV data folder, kept in the settings table.
    ''' </summary>
    Public Sub mnuEditDataSettingsClick() Implements IVTMDIMain.mnuEditDataSettingsClick
        Dim sSource As String = goGlobals.goIni.LoadData(INI_SECTION_DATA, INI_ITEM_DATA_SOURCE, DEFAULT_DATA_SOURCE)
        Dim sFolder As String = goGlobals.goIni.LoadData(INI_SECTION_DATA, INI_ITEM_CSV_FOLDER, Path.Combine(msAppPath, "Data", "CSV"))
        Using oForm As New frmDataSettings(sSource, sFolder)
            If oForm.ShowDialog() <> DialogResult.OK Then Exit Sub
            goGlobals.goIni.SaveData(INI_SECTION_DATA, INI_ITEM_DATA_SOURCE, oForm.DataSource)
            goGlobals.goIni.SaveData(INI_SECTION_DATA, INI_ITEM_CSV_FOLDER, oForm.CSVFolder)
            SetDataStore(oForm.DataSource, oForm.CSVFolder)
        End Using
    End Sub

    ''' <summary>
    ''' File > Import Data: imports the bars of a CSV file the user picks; its name is the symbol's
    ''' unless the user gives another.
    ''' </summary>
    Public Sub mnuFileImportDataClick() Implements IVTMDIMain.mnuFileImportDataClick
        Dim sNativeInfo As String = String.Empty
        Try
            Using oDialog As New OpenFileDialog
                oDialog.Filter = TL("CSV files (*.csv)|*.csv|All files (*.*)|*.*")
                If oDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
                Dim sSymbol As String = InputBox(TL("Symbol (%1 %2)", CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE), TL("Import Data"), Path.GetFileNameWithoutExtension(oDialog.FileName).ToUpperInvariant)
                If sSymbol.Length = 0 Then Exit Sub
                Dim nBars As Integer = ImportDataFile(oDialog.FileName, sSymbol, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE)
                ReportTest(TL("Import Data"), TL("%1: %2 bars imported", sSymbol, nBars))
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the bars of a CSV file (date, open, high, low, close, volume and open interest a
    ''' line; lines that start with no date are skipped) to the store: daily bars, or minute bars
    ''' whose compression is the first gap between two bars when the dates have times. Returns
    ''' the number of bars read.
    ''' </summary>
    Public Function ImportDataFile(ByVal sFile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Integer
        Dim adDate As New Generic.List(Of Date)
        Dim aafPrice(5) As Generic.List(Of Single)
        Dim nPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily
        Dim nCompression As Short = 1

        For k As Integer = 0 To 5
            aafPrice(k) = New Generic.List(Of Single)
        Next k
        For Each sLine As String In File.ReadAllLines(sFile)
            Dim asField() As String = sLine.Split(","c)
            Dim dDate As Date
            If asField.Length < 5 OrElse Not Date.TryParse(asField(0), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dDate) Then Continue For
            adDate.Add(dDate)
            For k As Integer = 0 To 5
                aafPrice(k).Add(If(k + 1 < asField.Length AndAlso asField(k + 1).Trim.Length > 0, Single.Parse(asField(k + 1), Globalization.CultureInfo.InvariantCulture), 0))
            Next k
        Next sLine
        If adDate.Count = 0 Then Return 0

        If adDate.Exists(Function(d) d.TimeOfDay.Ticks <> 0) Then
            nPeriodicity = enuPeriodicity.enuPeriodMinutes
            If adDate.Count > 1 Then nCompression = CShort(Math.Max(1, adDate(1).Subtract(adDate(0)).TotalMinutes))
        End If
        goGlobals.goLoadSave.SaveData(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeStock, sSymbol, String.Empty, goWorld.ProfileMode, nPeriodicity, nCompression, True, adDate.Count, adDate.ToArray, aafPrice(0).ToArray, aafPrice(1).ToArray, aafPrice(2).ToArray, aafPrice(3).ToArray, aafPrice(4).ToArray, aafPrice(5).ToArray, 0)
        Return adDate.Count
    End Function

End Class
