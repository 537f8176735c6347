Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core as the process library's callback (VTProcess70.goOTProcessCallback: the commands
''' that the symbols' data queue) and as its progress status (VTProcess70.goProcess).
''' </summary>
Partial Public Class CCoreLib
    Implements IOTProcessCallback
    Implements IOTProcessStatus

#Region " IOTProcessCallback, joined "

    ''' <summary>
    ''' A symbol's data asks the data server: to open its handle on the feed (to validate the
    ''' symbol) or for bars between two dates.
    ''' </summary>
    Private Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId, ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nNumRecs As Integer, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal bDeleteData As Boolean, ByVal bDownloadData As Boolean) Implements IOTProcessCallback.CmdRequestAddDataItem
        ' The cast to the concrete CRTData happens before the command is looked at, so an
        ' IOTRTData of another class throws InvalidCastException whatever the command.
        Dim oData As VTProcess70.CRTData = CType(oRTData, VTProcess70.CRTData)
        Select Case nCommand
            Case enuCommandId.enuOpenHandle
                ' The handle is opened with the symbol key the data already holds; the
                ' periodicity, dates and count are not used for this command.
                VTProcess70.goDataServer.OpenHandle(oData, oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType)
            Case enuCommandId.enuRequestData
                ' The date range and the record count are passed through as given. The priority,
                ' the requirements and the delete and download flags are not passed on.
                VTProcess70.goDataServer.RequestData(oData, nPeriodicity, nCompression, dStartDate, dEndDate, nNumRecs)
            Case Else
                ' Any other command is reported with the enum's name, or with its number when the
                ' value names no member.
                NotJoined("IOTProcessCallback.CmdRequestAddDataItem " & nCommand.ToString)
        End Select
    End Sub

    ''' <summary>
    ''' Completes a symbol's key: a symbol the data server holds keeps its own, another gets the
    ''' country given and the data store's exchange and type of it.
    ''' </summary>
    Private Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean Implements IOTProcessCallback.ResolveSymbolEx
        ' Read only when the store's lookup succeeds.
        Dim tInfo As TypeSymbolInfo = Nothing
        ' The key starts as given. With an exchange given, nothing is looked up, and the result
        ' depends on that exchange alone.
        tSymbol.sSymbol = sSymbol
        tSymbol.sCountry = sCountry
        tSymbol.sExchange = sExchange
        tSymbol.nSymbolType = nSymbolType
        ' Looked up only when the exchange is empty and a store exists; AndAlso keeps
        ' GetSymbolInfo from being called on Nothing. The store's country replaces the one given,
        ' and the symbol type is not taken from the store.
        If String.IsNullOrEmpty(sExchange) AndAlso Not goGlobals.goLoadSave Is Nothing AndAlso goGlobals.goLoadSave.GetSymbolInfo(String.Empty, sSymbol, tInfo) Then
            tSymbol.sCountry = tInfo.sCountry
            tSymbol.sExchange = tInfo.sExchange
        End If
        ' A type at or below enuSymbolTypeInvalid becomes a stock, whether or not the lookup ran.
        If tSymbol.nSymbolType <= enuSymbolType.enuSymbolTypeInvalid Then tSymbol.nSymbolType = enuSymbolType.enuSymbolTypeStock
        ' Both ByRef keys leave with the same values.
        tDPSymbol = tSymbol
        ' True only when an exchange is known. For example, ABC with no exchange, unknown to the
        ' store, returns False even though both keys are filled.
        Return Not String.IsNullOrEmpty(tSymbol.sExchange)
    End Function

    ''' <summary>
    ''' The analyses asked for while the queue is paused (PauseQueue), each once, in order.
    ''' </summary>
    Private ReadOnly mcolQueuedAnalyses As New Generic.List(Of Tuple(Of IAnalyze, enuPeriodicity, Short))
    ''' <summary>
    ''' False at start, so requests run at once until PauseQueue(True) is called.
    ''' </summary>
    Private mbQueuePaused As Boolean

    ''' <summary>
    ''' Runs a symbol's analysis of a timeframe at once, with the analysis settings of the
    ''' profile open (with none open there is nothing to analyse for); while the queue is paused
    ''' it waits there.
    ''' </summary>
    Private Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTProcessCallback.QueueAnalysis
        Dim sNativeInfo As String = String.Empty
        ' Both the queuing and the run are inside the Try, so a failure in either is logged
        ' through the filter.
        Try
            If mbQueuePaused Then
                ' Tuple equality compares the three items. The same analysis object with the same
                ' periodicity and compression is queued once, while a different compression makes
                ' a second entry.
                Dim tItem As Tuple(Of IAnalyze, enuPeriodicity, Short) = Tuple.Create(oAnalyze, nPeriodicity, nCompression)
                If Not mcolQueuedAnalyses.Contains(tItem) Then mcolQueuedAnalyses.Add(tItem)
                ' Nothing runs while the queue is paused; PauseQueue(False) calls this method
                ' again for each entry.
                Exit Sub
            End If
            Dim tSettings As TypeAnalyzeSettings
            ' CAnalyze's Analyze is not a member of IAnalyze: it is called through the object.
            Dim oAnalysis As Object = oAnalyze

            ' Checked after the pause test, so paused requests are queued even with no profile
            ' open and meet this check only when resumed.
            If goProfile Is Nothing Then Exit Sub
            ' The settings come from the default trade period of the timeframe asked for, together
            ' with the world's minimum periodicity and compression.
            goWorld.GetAnalyzeSettings(goTradePeriodMgr.DefaultTP(nPeriodicity, nCompression), goWorld.MinPeriodicity, goWorld.MinCompression, tSettings)
            ' A late-bound call, resolved at run time under Option Strict Off. An object without a
            ' matching Analyze throws MissingMemberException here.
            oAnalysis.Analyze(nPeriodicity, nCompression, tSettings, goProfile.Name)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " IOTProcessStatus "

    ''' <summary>
    ''' Starts empty, so the getter never returns Nothing before a set.
    ''' </summary>
    Private msProcessMajor As String = String.Empty
    Private mfProcessPercent As Single
    Private mfProcessMinorPercent As Single
    ''' <summary>
    ''' True at start: no process is running.
    ''' </summary>
    Private mbProcessIsDone As Boolean = True
    ''' <summary>
    ''' Set only through ProcessIsCanceled or CancelProcess, and cleared when a process is marked
    ''' done.
    ''' </summary>
    Private mbProcessIsCanceled As Boolean
    Private mbProcessIsCancelable As Boolean
    Private msGameSymbol As String = String.Empty

    ''' <summary>
    ''' Errors are only logged; no status field changes.
    ''' </summary>
    Private Sub ProcessError(ByVal sErrorMessage As String) Implements IOTProcessStatus.ProcessError
        modOTError.Log("Process: {0}", sErrorMessage)
    End Sub

    ''' <summary>
    ''' What the process does now, traced.
    ''' </summary>
    Private Property ProcessMajor() As String Implements IOTProcessStatus.ProcessMajor
        Get
            Return msProcessMajor
        End Get
        Set(ByVal Value As String)
            msProcessMajor = Value
            ' An empty or Nothing value is stored but not traced.
            If Not String.IsNullOrEmpty(Value) Then Trace.WriteLine(Value, "Process")
        End Set
    End Property

    Private Property ProcessPercent() As Single Implements IOTProcessStatus.ProcessPercent
        Get
            Return mfProcessPercent
        End Get
        Set(ByVal Value As Single)
            ' Stored as given, with no range check and no notice to anyone.
            mfProcessPercent = Value
        End Set
    End Property

    Private Property ProcessMinorPercent() As Single Implements IOTProcessStatus.ProcessMinorPercent
        Get
            Return mfProcessMinorPercent
        End Get
        Set(ByVal Value As Single)
            ' Kept apart from ProcessPercent; neither setter touches the other.
            mfProcessMinorPercent = Value
        End Set
    End Property

    Private Property ProcessIsDone() As Boolean Implements IOTProcessStatus.ProcessIsDone
        Get
            Return mbProcessIsDone
        End Get
        Set(ByVal Value As Boolean)
            mbProcessIsDone = Value
            ' Marking a process done clears a cancel, so the next process starts uncanceled.
            ' Setting False leaves the cancel flag as it is.
            If Value Then mbProcessIsCanceled = False
        End Set
    End Property

    Private Property ProcessIsCanceled() As Boolean Implements IOTProcessStatus.ProcessIsCanceled
        Get
            Return mbProcessIsCanceled
        End Get
        Set(ByVal Value As Boolean)
            ' Setting this directly skips the cancelable check that CancelProcess keeps.
            mbProcessIsCanceled = Value
        End Set
    End Property

    Private Property ProcessIsCancelable() As Boolean Implements IOTProcessStatus.ProcessIsCancelable
        Get
            Return mbProcessIsCancelable
        End Get
        Set(ByVal Value As Boolean)
            ' Only read by CancelProcess; changing it later does not undo a cancel already set.
            mbProcessIsCancelable = Value
        End Set
    End Property

    Private Sub CancelProcess() Implements IOTProcessStatus.CancelProcess
        ' With cancelable False, a cancel request is dropped and ProcessIsCanceled stays False.
        If mbProcessIsCancelable Then mbProcessIsCanceled = True
    End Sub

    Private Property GameSymbol() As String Implements IOTProcessStatus.GameSymbol
        Get
            Return msGameSymbol
        End Get
        Set(ByVal Value As String)
            ' Stored and returned only.
            msGameSymbol = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets the window and the feed's callbacks run while a process waits.
    ''' </summary>
    Private Sub ProcessDoEvents(ByVal bPauseQueue As Boolean) Implements IOTProcessStatus.DoEvents
        ' Processes the pending window messages on the calling thread, so handlers, including
        ' QueueAnalysis, can run inside this call. bPauseQueue is not used.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Pauses the analysis queue, or resumes it: the analyses asked for meanwhile run.
    ''' </summary>
    Private Sub PauseQueue(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseQueue
        ' The flag is set first. During the loop below, an analysis asked for after a handler has
        ' paused the queue again is queued rather than run.
        mbQueuePaused = bPause
        ' Pausing only sets the flag; entries wait in mcolQueuedAnalyses.
        If bPause Then Exit Sub
        ' The queue is copied and emptied before the loop. Entries added while it runs go into the
        ' emptied list instead of changing the one being enumerated, which would throw.
        Dim atQueued() As Tuple(Of IAnalyze, enuPeriodicity, Short) = mcolQueuedAnalyses.ToArray
        mcolQueuedAnalyses.Clear()
        For Each tItem As Tuple(Of IAnalyze, enuPeriodicity, Short) In atQueued
            ' Entries run in the order they were queued. If a handler pauses the queue again, the
            ' remaining ones go back into it.
            QueueAnalysis(tItem.Item1, tItem.Item2, tItem.Item3)
        Next tItem
    End Sub

    Private Sub PauseDataServer(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseDataServer
        ' Pausing the data server only reports the call; the data server is not touched.
        NotJoined("IOTProcessStatus.PauseDataServer")
    End Sub

    Private Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.AnalyzeTime
        ' The milliseconds replace %1; timings are traced, not kept.
        Trace.WriteLine(TL("Analysis: %1 ms", nNumMiliSeconds), "Process")
    End Sub

    Private Sub PatternsTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.PatternsTime
        ' Pattern timings are traced under the same Process category as the analysis ones.
        Trace.WriteLine(TL("Patterns: %1 ms", nNumMiliSeconds), "Process")
    End Sub

    Private Sub DebugStats(ByVal sStats As String) Implements IOTProcessStatus.DebugStats
        ' The text is traced as given.
        Trace.WriteLine(sStats, "Process")
    End Sub

    Private Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer) Implements IOTProcessStatus.RTTimeSinceLastUpdate
        ' The seconds replace %1.
        Trace.WriteLine(TL("Real-time: %1 s since the last update", nNumSecond), "Process")
    End Sub

#End Region

#Region " IOTProcessCallback, not joined yet "

    ''' <summary>
    ''' This member and the ones below it hand their own name to NotJoined and keep no state.
    ''' </summary>
    Private Sub IOTProcessCallback_AutoModeTimerFormClosed() Implements IOTProcessCallback.AutoModeTimerFormClosed
        NotJoined("IOTProcessCallback.AutoModeTimerFormClosed")
    End Sub

    Private Sub IOTProcessCallback_AutoModeTimerTick() Implements IOTProcessCallback.AutoModeTimerTick
        NotJoined("IOTProcessCallback.AutoModeTimerTick")
    End Sub

    Private Property IOTProcessCallback_mdiWindowState() As Short Implements IOTProcessCallback.mdiWindowState
        Get
            NotJoined("IOTProcessCallback.mdiWindowState")
            ' Nothing as a Short is 0, so the getter gives 0 when NotJoined returns.
            Return Nothing
        End Get
        Set(ByVal Value As Short)
            ' The value set is dropped.
            NotJoined("IOTProcessCallback.mdiWindowState")
        End Set
    End Property

    Private Sub IOTProcessCallback_CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass, ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String, ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS) Implements IOTProcessCallback.CalculateGroupStatisticsPC
        ' tSettings and stats are ByRef but stay as the caller passed them.
        NotJoined("IOTProcessCallback.CalculateGroupStatisticsPC")
    End Sub

    Private Function IOTProcessCallback_IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean Implements IOTProcessCallback.IsGroupSymbol
        NotJoined("IOTProcessCallback.IsGroupSymbol")
        ' Nothing as a Boolean is False, so the symbol reads as no group; nSymbolClass and
        ' sCorrSymbol stay unchanged.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_ProcessCommands(ByVal bProcessCommands As Boolean, ByVal bProcessSymbols As Boolean) Implements IOTProcessCallback.ProcessCommands
        NotJoined("IOTProcessCallback.ProcessCommands")
    End Sub

    Private Sub IOTProcessCallback_CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire) Implements IOTProcessCallback.CmdRequest
        NotJoined("IOTProcessCallback.CmdRequest")
    End Sub

    Private Sub IOTProcessCallback_CmdRequestAddSymbolToAnalyze(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass) Implements IOTProcessCallback.CmdRequestAddSymbolToAnalyze
        NotJoined("IOTProcessCallback.CmdRequestAddSymbolToAnalyze")
    End Sub

    Private Sub IOTProcessCallback_CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass) Implements IOTProcessCallback.CmdRequestAddSymbolToAnalyzeEx
        NotJoined("IOTProcessCallback.CmdRequestAddSymbolToAnalyzeEx")
    End Sub

    Private Function IOTProcessCallback_NeedToRunSignalOnSymbol(ByVal oSymbol As INSSymbol, ByVal nSubSet As enumRunType, ByVal dtSettings As Date) As Boolean Implements IOTProcessCallback.NeedToRunSignalOnSymbol
        NotJoined("IOTProcessCallback.NeedToRunSignalOnSymbol")
        ' False: the signal reads as not needed.
        Return Nothing
    End Function

    Private Function IOTProcessCallback_LoadOTData(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IOTProcessCallback.LoadOTData
        NotJoined("IOTProcessCallback.LoadOTData")
        ' Nothing as an Integer is 0.
        Return Nothing
    End Function

    Private Function IOTProcessCallback_LoadOTDataNET(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef bAdjustNumRec As Boolean, ByRef dStartDate As Date) As IOTDP Implements IOTProcessCallback.LoadOTDataNET
        NotJoined("IOTProcessCallback.LoadOTDataNET")
        ' A null IOTDP; bAdjustNumRec and dStartDate stay as the caller passed them.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_frmFocusListDateOfSignals(ByVal dDate As Date) Implements IOTProcessCallback.frmFocusListDateOfSignals
        NotJoined("IOTProcessCallback.frmFocusListDateOfSignals")
    End Sub

    Private Sub IOTProcessCallback_frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType) Implements IOTProcessCallback.frmFocusListFreeObjectReference
        NotJoined("IOTProcessCallback.frmFocusListFreeObjectReference")
    End Sub

    Private Sub IOTProcessCallback_frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) Implements IOTProcessCallback.frmFocusListRefreshRow
        NotJoined("IOTProcessCallback.frmFocusListRefreshRow")
    End Sub

    Private Sub IOTProcessCallback_frmFocusListApplyChartOptions() Implements IOTProcessCallback.frmFocusListApplyChartOptions
        NotJoined("IOTProcessCallback.frmFocusListApplyChartOptions")
    End Sub

    Private Sub IOTProcessCallback_frmFocusListDataChanged() Implements IOTProcessCallback.frmFocusListDataChanged
        NotJoined("IOTProcessCallback.frmFocusListDataChanged")
    End Sub

    Private Function IOTProcessCallback_frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean Implements IOTProcessCallback.frmFocusListSymbolExists
        NotJoined("IOTProcessCallback.frmFocusListSymbolExists")
        ' False: the symbol reads as not in the list.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) Implements IOTProcessCallback.frmFocusListUpdateSymbolFilter
        NotJoined("IOTProcessCallback.frmFocusListUpdateSymbolFilter")
    End Sub

    Private Sub IOTProcessCallback_frmFocusListCheckKeyDown(ByVal nKeyCode As Integer, ByVal nShift As Integer) Implements IOTProcessCallback.frmFocusListCheckKeyDown
        NotJoined("IOTProcessCallback.frmFocusListCheckKeyDown")
    End Sub

    Private Sub IOTProcessCallback_StartupRealtime(ByVal nStartupType As enuRTStartup) Implements IOTProcessCallback.StartupRealtime
        NotJoined("IOTProcessCallback.StartupRealtime")
    End Sub

    Private Sub IOTProcessCallback_ManageTemplates() Implements IOTProcessCallback.ManageTemplates
        NotJoined("IOTProcessCallback.ManageTemplates")
    End Sub

    Private Sub IOTProcessCallback_ViewDataPeriod() Implements IOTProcessCallback.ViewDataPeriod
        NotJoined("IOTProcessCallback.ViewDataPeriod")
    End Sub

    Private Sub IOTProcessCallback_EditTradeplans() Implements IOTProcessCallback.EditTradeplans
        NotJoined("IOTProcessCallback.EditTradeplans")
    End Sub

    Private Sub IOTProcessCallback_ShowRepairForm() Implements IOTProcessCallback.ShowRepairForm
        NotJoined("IOTProcessCallback.ShowRepairForm")
    End Sub

    Private Sub IOTProcessCallback_CloseAllCharts() Implements IOTProcessCallback.CloseAllCharts
        NotJoined("IOTProcessCallback.CloseAllCharts")
    End Sub

    Private Function IOTProcessCallback_Edition(ByVal bMainProductOnly As Boolean) As String Implements IOTProcessCallback.Edition
        NotJoined("IOTProcessCallback.Edition")
        ' The edition is Nothing, not an empty string.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_SetupChartControls() Implements IOTProcessCallback.SetupChartControls
        NotJoined("IOTProcessCallback.SetupChartControls")
    End Sub

    Private Sub IOTProcessCallback_UpdateChartDate() Implements IOTProcessCallback.UpdateChartDate
        NotJoined("IOTProcessCallback.UpdateChartDate")
    End Sub

    Private Property IOTProcessCallback_ChartDays() As Integer Implements IOTProcessCallback.ChartDays
        Get
            NotJoined("IOTProcessCallback.ChartDays")
            ' Gives 0 days.
            Return Nothing
        End Get
        Set(ByVal Value As Integer)
            ' The days set are dropped.
            NotJoined("IOTProcessCallback.ChartDays")
        End Set
    End Property

    Private Property IOTProcessCallback_ChartDate() As Date Implements IOTProcessCallback.ChartDate
        Get
            NotJoined("IOTProcessCallback.ChartDate")
            ' Nothing as a Date is its default, midnight of 1 January 0001.
            Return Nothing
        End Get
        Set(ByVal Value As Date)
            ' The date set is dropped.
            NotJoined("IOTProcessCallback.ChartDate")
        End Set
    End Property

    Private Sub IOTProcessCallback_ShowDeleteProfile() Implements IOTProcessCallback.ShowDeleteProfile
        NotJoined("IOTProcessCallback.ShowDeleteProfile")
    End Sub

    Private Sub IOTProcessCallback_FLSetFocus() Implements IOTProcessCallback.FLSetFocus
        NotJoined("IOTProcessCallback.FLSetFocus")
    End Sub

    Private Function IOTProcessCallback_ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean Implements IOTProcessCallback.ValidProfileToImport
        NotJoined("IOTProcessCallback.ValidProfileToImport")
        ' False: the profile reads as not valid to import.
        Return Nothing
    End Function

    Private Function IOTProcessCallback_ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean Implements IOTProcessCallback.ImportSymbols
        NotJoined("IOTProcessCallback.ImportSymbols")
        ' False, as if nothing was imported.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String) Implements IOTProcessCallback.ChartBookReload
        NotJoined("IOTProcessCallback.ChartBookReload")
    End Sub

    Private Function IOTProcessCallback_AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean Implements IOTProcessCallback.AddNewSymbol
        NotJoined("IOTProcessCallback.AddNewSymbol")
        ' False; the ByRef symbol key stays as given.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_EditPatterns() Implements IOTProcessCallback.EditPatterns
        NotJoined("IOTProcessCallback.EditPatterns")
    End Sub

    Private Sub IOTProcessCallback_EditPrintSetup() Implements IOTProcessCallback.EditPrintSetup
        NotJoined("IOTProcessCallback.EditPrintSetup")
    End Sub

    Private Function IOTProcessCallback_ProcessSymbolCmdCount() As Integer Implements IOTProcessCallback.ProcessSymbolCmdCount
        NotJoined("IOTProcessCallback.ProcessSymbolCmdCount")
        ' A count of 0.
        Return Nothing
    End Function

    Private Function IOTProcessCallback_DetermineAnalysisPriority(ByVal oAnalyze As VTBase70.IAnalyze) As enuSymbolTestPriority Implements IOTProcessCallback.DetermineAnalysisPriority
        NotJoined("IOTProcessCallback.DetermineAnalysisPriority")
        ' Nothing as an enum is its value 0, which may name no member.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Integer, ByVal dDate As Date) Implements IOTProcessCallback.DoBatchDelete
        NotJoined("IOTProcessCallback.DoBatchDelete")
    End Sub

    Private Sub IOTProcessCallback_RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As Date, ByVal dDateSignals As Date, ByVal nSubSet As Short, ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean) Implements IOTProcessCallback.RunTestsAndSignals
        NotJoined("IOTProcessCallback.RunTestsAndSignals")
    End Sub

    Private Sub IOTProcessCallback_UpdateAllStrategyTables() Implements IOTProcessCallback.UpdateAllStrategyTables
        NotJoined("IOTProcessCallback.UpdateAllStrategyTables")
    End Sub

    Private Function IOTProcessCallback_GetLoadSave(ByVal sDataSource As String, ByVal sDataPath As String) As INSLoadSave Implements IOTProcessCallback.GetLoadSave
        NotJoined("IOTProcessCallback.GetLoadSave")
        ' A null INSLoadSave.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String, ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short) Implements IOTProcessCallback.GetLoginInfo
        ' The ByRef login fields, the timeout included, stay as the caller passed them.
        NotJoined("IOTProcessCallback.GetLoginInfo")
    End Sub

    Private Sub IOTProcessCallback_ClearDataQueue() Implements IOTProcessCallback.ClearDataQueue
        NotJoined("IOTProcessCallback.ClearDataQueue")
    End Sub

    Private Sub IOTProcessCallback_UpdateProfile(ByVal sProfilePath As String) Implements IOTProcessCallback.UpdateProfile
        NotJoined("IOTProcessCallback.UpdateProfile")
    End Sub

    Private Function IOTProcessCallback_GetLoadSaveDataSources() As String() Implements IOTProcessCallback.GetLoadSaveDataSources
        NotJoined("IOTProcessCallback.GetLoadSaveDataSources")
        ' Nothing rather than an empty array, so a For Each over the result throws
        ' NullReferenceException.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_SetActiveChart(ByVal oChart As INSChart) Implements IOTProcessCallback.SetActiveChart
        NotJoined("IOTProcessCallback.SetActiveChart")
    End Sub

    Private Sub IOTProcessCallback_ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority) Implements IOTProcessCallback.ChangeSymbolPriority
        NotJoined("IOTProcessCallback.ChangeSymbolPriority")
    End Sub

    Private Sub IOTProcessCallback_ChartControlMaximize(ByVal oChartMaximized As INSChart) Implements IOTProcessCallback.ChartControlMaximize
        NotJoined("IOTProcessCallback.ChartControlMaximize")
    End Sub

    Private Sub IOTProcessCallback_ChartControlRestore(ByVal oChart As INSChart) Implements IOTProcessCallback.ChartControlRestore
        NotJoined("IOTProcessCallback.ChartControlRestore")
    End Sub

    Private Sub IOTProcessCallback_ChartControlMinimize(ByVal oChart As INSChart) Implements IOTProcessCallback.ChartControlMinimize
        NotJoined("IOTProcessCallback.ChartControlMinimize")
    End Sub

    Private Sub IOTProcessCallback_ChartControlClose(ByVal oChart As INSChart) Implements IOTProcessCallback.ChartControlClose
        NotJoined("IOTProcessCallback.ChartControlClose")
    End Sub

    Private Sub IOTProcessCallback_ToggleGroup(ByVal oChart As INSChart) Implements IOTProcessCallback.ToggleGroup
        NotJoined("IOTProcessCallback.ToggleGroup")
    End Sub

    Private Function IOTProcessCallback_GetProductInstallPath(ByVal sProduct As String) As String Implements IOTProcessCallback.GetProductInstallPath
        NotJoined("IOTProcessCallback.GetProductInstallPath")
        ' The path is Nothing.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_DownloadWEBIniFile(ByVal bRetry As Boolean) Implements IOTProcessCallback.DownloadWEBIniFile
        NotJoined("IOTProcessCallback.DownloadWEBIniFile")
    End Sub

    Private Sub IOTProcessCallback_ShowSplash(ByVal bShow As Boolean) Implements IOTProcessCallback.ShowSplash
        NotJoined("IOTProcessCallback.ShowSplash")
    End Sub

    Private Sub IOTProcessCallback_frmFocusListRefreshData() Implements IOTProcessCallback.frmFocusListRefreshData
        NotJoined("IOTProcessCallback.frmFocusListRefreshData")
    End Sub

    Private Sub IOTProcessCallback_frmFocusListSetFontSize(ByVal fFontSize As Single) Implements IOTProcessCallback.frmFocusListSetFontSize
        NotJoined("IOTProcessCallback.frmFocusListSetFontSize")
    End Sub

    Private Sub IOTProcessCallback_SetChartForDragDropStart(ByVal oChart As INSChart) Implements IOTProcessCallback.SetChartForDragDropStart
        NotJoined("IOTProcessCallback.SetChartForDragDropStart")
    End Sub

    Private Function IOTProcessCallback_IsIntraDayData() As Boolean Implements IOTProcessCallback.IsIntraDayData
        NotJoined("IOTProcessCallback.IsIntraDayData")
        ' False: the data reads as not intraday.
        Return Nothing
    End Function

    Private Sub IOTProcessCallback_UpdateBarsLoaded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTProcessCallback.UpdateBarsLoaded
        NotJoined("IOTProcessCallback.UpdateBarsLoaded")
    End Sub

    Private Sub IOTProcessCallback_InitializeServerScans() Implements IOTProcessCallback.InitializeServerScans
        NotJoined("IOTProcessCallback.InitializeServerScans")
    End Sub
#End Region

End Class
