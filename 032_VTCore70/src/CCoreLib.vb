Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The application core. Main hands it the program's folder (PreInit) and then the main window
''' (LaunchVT); every menu and form event of the main window reaches it as an IVTMDIMain call
''' through modMain.goConverted.
''' </summary>
<ComClass(CCoreLibClassID, CCoreLibInterfaceID)> _
Partial Public Class CCoreLib
    Implements IVTLaunch
    Implements IVTMDIMain

    ''' <summary>
    ''' Handed to InitError with the program's folder as the first step of PreInit, so the log
    ''' exists before any later startup step can fail and need logging.
    ''' </summary>
    Private Const LOG_FILE_NAME As String = "VisualTrader.log"
    ''' <summary>
    ''' The table in the settings database (sAppPath &amp; OTMDB) that CIni reads and writes; the
    ''' chart template manager is opened on the same database file.
    ''' </summary>
    Private Const INI_TABLE As String = "INI"

    ''' <summary>
    ''' Kept from PreInit; Tools &gt; Options builds its default CSV folder from it as
    ''' msAppPath\Data\CSV.
    ''' </summary>
    Private msAppPath As String
    Private msCommandArgs As String
    ''' <summary>
    ''' Nothing until LaunchVT fills it from CreateMainForm. Members that can run before that or
    ''' during shutdown check it for Nothing; FormLoad and FormKeyPress do not, so they rely on
    ''' LaunchVT having run. Several members cast it to Form, so the object must be a Windows Forms
    ''' form.
    ''' </summary>
    Friend moMainUI As IVTMDIMainUI
    ''' <summary>
    ''' Set only after the main window is shown, just before the message loop starts; VTStatus
    ''' reports it so callers can tell whether startup has finished.
    ''' </summary>
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Where the main window stands before the saved layout moves it (View > Reset puts it back).
    ''' </summary>
    Private moDefaultBounds As System.Drawing.Rectangle
    ''' <summary>
    ''' Names of members that have already been logged by NotJoined. HashSet.Add returns False for a
    ''' name it already holds, which keeps each name to one log line per run.
    ''' </summary>
    Private ReadOnly mcolNotJoined As New Generic.HashSet(Of String)

#Region " IVTLaunch "

    ''' <summary>
    ''' Sets up the program's folder, the error log, the globals and the settings database.
    ''' </summary>
    Public Sub PreInit(ByVal sAppPath As String, ByVal sCommandArgs As String) Implements IVTLaunch.PreInit
        msAppPath = sAppPath
        msCommandArgs = sCommandArgs
        ' InitError runs outside the Try, so an exception thrown by it goes straight to the caller
        ' of PreInit instead of to a log that does not exist yet.
        modOTError.InitError(sAppPath, LOG_FILE_NAME)

        Dim sNativeInfo As String = String.Empty
        Try
            ' goGlobals must exist before the next line stores the settings object in it. The
            ' database path is built by plain concatenation rather than Path.Combine, so sAppPath
            ' followed by OTMDB must already form the full file name.
            goGlobals = New CGlobals
            goGlobals.goIni = New CIni(sAppPath & OTMDB, INI_TABLE)
            goChartTemplateMgr = New CChartTemplateMgr(sAppPath & OTMDB)
            goTradePeriodMgr = New VTExchangeMgr70.CTradePeriodMgr
            modSDK.LoadPlugins(sAppPath)
            InitializeData()
            InitializeProfiles()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Joins the main window to this core, loads and shows it, and runs it until the program
    ''' ends.
    ''' </summary>
    Public Function LaunchVT(ByVal oLib As IVTEXE) As Boolean Implements IVTLaunch.LaunchVT
        Dim sNativeInfo As String = String.Empty
        Try
            ' The exe receives this core before it builds the main window, so the window it then
            ' creates can send its IVTMDIMain calls back here.
            oLib.Init(Me)
            ' From here on the Nothing checks on moMainUI in the other members pass.
            moMainUI = oLib.CreateMainForm()
            goGlobals.goMainWindow = moMainUI.GetIWindowInfo()
            ' Sets the menus from the stored geometry server flag, the same call that
            ' mnuToolsClick and SetGeometryServer make, with the same three False arguments.
            moMainUI.UpdateMenuStatus(goGlobals.GeometryServer, False, False, False)
            moMainUI.InitializeManuals()
            ' The ProgIDs found for test measurements become the entries of the test menus.
            Dim asProgIDs() As String = TestMeasurementProgIDs()
            moMainUI.InitializeTestMenus(asProgIDs)
            moMainUI.InitializeProfileList()
            ShowProfile()
            ' Runs before Show, so the bounds that FormLoad records are the window's bounds as
            ' created, taken before the saved layout moves it.
            FormLoad()
            moMainUI.tmrEODUpdateEnabled = True
            moMainUI.Show()
            ' Must be set before Application.Run, because Run blocks until the message loop ends.
            ' Setting it afterwards would leave VTStatus reporting False for the whole session.
            mbInitialized = True
            ' Runs the main window's message loop on this thread. The call returns when the window
            ' closes or when CloseVT calls Application.Exit.
            Application.Run(CType(moMainUI, Form))
            ' Reached only after the message loop ends normally. If an exception is caught, the
            ' function keeps its default result of False.
            LaunchVT = True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Function

#End Region

#Region " IVTMDIMain, joined "

    ''' <summary>
    ''' Returned as Object, so callers reach the globals late-bound, which Option Strict Off
    ''' permits.
    ''' </summary>
    Public ReadOnly Property GetgoGlobals() As Object Implements IVTMDIMain.GetgoGlobals
        Get
            Return goGlobals
        End Get
    End Property

    Public Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean) Implements IVTMDIMain.VTStatus
        bInitialized = mbInitialized
        ' Reports False rather than throwing when goGlobals was never created, for example when
        ' PreInit failed before its first step.
        bExiting = Not goGlobals Is Nothing AndAlso goGlobals.ExitStarted
    End Sub

    ''' <summary>
    ''' Ends the program: closes the settings database and the main window, which ends its
    ''' message loop. A second call while the first runs does nothing.
    ''' </summary>
    Public Sub CloseVT(ByVal nMethod As enumShutdownMethod) Implements IVTMDIMain.CloseVT
        Dim sNativeInfo As String = String.Empty
        Try
            ' The flag is raised before any shutdown step runs. A call that re-enters while
            ' shutdown is in progress, or any later call, therefore returns at once.
            If goGlobals.ExitStarted Then Exit Sub
            goGlobals.ExitStarted = True
            modOTError.Log("CloseVT: {0}", nMethod)

            ' The options are ended and the broker manager is shut down before the settings
            ' database is disposed. Nothing after that line in this method touches goIni.
            TerminateOptions()
            ' The broker manager may never have been created, so it is shut down only when it
            ' exists.
            If Not modUtilityMain.goBrokerManager Is Nothing Then modUtilityMain.goBrokerManager.Shutdown()
            goGlobals.goIni.Dispose()
            ' gbExit is raised before Application.Exit closes the forms, so code that runs while
            ' they close can already see it.
            goGlobals.gbExit = True
            ' Closes every open form and ends the message loop, so Application.Run in LaunchVT
            ' returns and LaunchVT reports True.
            Application.Exit()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the main window where the last run left it.
    ''' </summary>
    Public Sub FormLoad() Implements IVTMDIMain.FormLoad
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oForm As Form = CType(moMainUI, Form)
            ' The bounds are recorded before RestoreFormPosition moves the window. For example, a
            ' window created at (0, 0, 800×600) whose saved layout is (100, 50, 1024×768) keeps
            ' (0, 0, 800×600) here, and View > Reset puts it back there.
            moDefaultBounds = oForm.Bounds
            ' The window's present location and size are passed along with the window itself.
            goGlobals.goIni.RestoreFormPosition(oForm, oForm.Location, oForm.Size)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The main window has saved its position before this is called.
    ''' </summary>
    Public Sub mnuFileExitClick() Implements IVTMDIMain.mnuFileExitClick
        ' CloseVT logs the method enuFileExit, and if shutdown is already under way the call does
        ' nothing.
        CloseVT(enumShutdownMethod.enuFileExit)
    End Sub

#End Region

#Region " IVTMDIMain, the exchange manager's tests "

    ''' <summary>
    ''' Logs a test's result and shows it, unless the program runs its own tests.
    ''' </summary>
    Private Sub ReportTest(ByVal sTest As String, ByVal sResult As String)
        ' Every result is logged. The modal message box is left out during automated testing,
        ' because it would halt the run until someone closes it.
        modOTError.Log("{0}: {1}", sTest, sResult)
        If Not gbAutoTesting Then
            MsgBox(sResult, MsgBoxStyle.Information, sTest)
        End If
    End Sub

    Private Function TestTradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        ' Takes a reference on the trade period of the test country and exchange in Eastern time.
        ' Each caller hands it back with FreeReference once it is done, as both test handlers do.
        Return CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).GetReference(String.Empty, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, nPeriodicity, nCompression, enuNSTimeZone.enuTZEastern, Nothing)
    End Function

    ''' <summary>
    ''' A data package of the test exchange holding the test data set: nNumRec bars up to now.
    ''' oTP, its trade period, may be Nothing.
    ''' </summary>
    Private Function TestDataSet(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oTP As INSTradePeriodPC, ByVal nNumRec As Integer) As VTVotingEngine70.CDP
        Dim oDP As New VTVotingEngine70.CDP

        ' The package is set up for a stock on the test exchange with a tick of 0.01, at the
        ' periodicity and compression the caller asked for.
        oDP.Initialize(String.Empty, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, 0.01, nPeriodicity, nCompression, oTP, Nothing, Nothing, Nothing)
        ' Fills the package with nNumRec generated bars ending at the present time.
        Call New CTesting().CreateDataSet(1, oDP, nNumRec, nPeriodicity, nCompression, False)
        Return oDP
    End Function

    ''' <summary>
    ''' Test > Exchange info: the time zone, sessions and trade dates of the test exchange today.
    ''' </summary>
    Public Sub mnuTestExchangeInfoClick() Implements IVTMDIMain.mnuTestExchangeInfoClick
        Dim sNativeInfo As String = String.Empty
        Try
            ' A daily trade period with compression 1, used only for its calendar and session
            ' data.
            Dim oTP As INSTradePeriodPC = TestTradePeriod(enuPeriodicity.enuPeriodDaily, 1)
            Dim dToday As Date = Today
            Dim sInfo As String

            sInfo = TL("%1 %2, time zone %3", CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).TimeZoneMgr.GetTimeZoneDisplayName(oTP.TimeZone))
            ' Sessions are numbered from 1. If the exchange reports no sessions, the loop body
            ' never runs and only the time zone line is shown.
            For nSession As Short = 1 To oTP.NumDailySessions
                ' Times use 24-hour "HH:mm" format, so a session that opens at 9:30 in the
                ' afternoon shows as 21:30.
                sInfo &= vbCrLf & TL("Session %1: %2 - %3", nSession, oTP.SessionOpen(dToday, nSession).ToString("HH:mm"), oTP.SessionClose(dToday, nSession).ToString("HH:mm"))
            Next nSession
            sInfo &= vbCrLf & TL("Today (%1) is %2", dToday.ToShortDateString, If(oTP.IsHoliday(dToday), TL("a holiday"), TL("no holiday")))
            ' Both dates are taken relative to today, whether or not today is itself a trade date.
            sInfo &= vbCrLf & TL("Previous trade date %1, next trade date %2", oTP.PrevTradeDate(dToday).ToShortDateString, oTP.NextTradeDate(dToday).ToShortDateString)
            ' The reference is handed back before the report is shown, so a modal box left open
            ' does not keep it held.
            CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).FreeReference(oTP, Nothing)

            ReportTest(TL("Exchange info"), sInfo)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Test > TBOs: makes the test data set in NUM_TEST_BARS 15-minute bars, converts each bar's
    ''' date to its TBO and back through the data package and its trade period, and reports every
    ''' mismatch.
    ''' </summary>
    Public Sub mnuTestTBOsClick() Implements IVTMDIMain.mnuTestTBOsClick
        Const NUM_TEST_BARS As Integer = 200
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTP As INSTradePeriodPC = TestTradePeriod(enuPeriodicity.enuPeriodMinutes, 15)
            ' The trade period and the data set use the same periodicity and compression (15
            ' minutes), so the package converts its dates on the same calendar as the trade
            ' period.
            Dim oDP As VTVotingEngine70.CDP = TestDataSet(enuPeriodicity.enuPeriodMinutes, 15, oTP, NUM_TEST_BARS)
            Dim sMismatches As String = String.Empty
            Dim nMismatches As Integer

            ' The loop runs over the bars the package actually holds, which need not be exactly
            ' NUM_TEST_BARS.
            For j As Integer = 0 To oDP.NumRec - 1
                Dim lTBO As Integer = oDP.ConvertDateToTBO(oDP.Date(j), enuPeriodicity.enuPeriodMinutes, 15)
                Dim dBack As Date = oDP.ConvertTBOToDate(lTBO, enuPeriodicity.enuPeriodMinutes, 15)
                ' A bar counts as one mismatch if either direction disagrees. For example, a bar
                ' stored with TBO 37 whose date converts to 38 counts once, even when converting
                ' 38 back also misses the bar's date.
                If lTBO <> oDP.TBO(j) OrElse dBack <> oDP.Date(j) Then
                    nMismatches += 1
                    sMismatches &= vbCrLf & TL("%1: TBO %2 (expected %3), back to %4", oDP.Date(j), lTBO, oDP.TBO(j), dBack)
                End If
            Next j
            CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).FreeReference(oTP, Nothing)

            ' The summary line comes first, followed by one line for each mismatch collected
            ' above.
            ReportTest(TL("TBOs"), TL("%1 bars from %2 to %3, %4 mismatches", oDP.NumRec, oDP.Date(0), oDP.Date(oDP.NumRec - 1), nMismatches) & sMismatches)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuTestErrorHandlingExchangeMgrSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingExchangeMgrSolvedClick
        ' There is no Try here, so whatever the exchange manager's test lets escape reaches the
        ' main window's caller.
        Call New VTExchangeMgr70.CExchangeMgrLib().TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingExchangeMgrUnSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingExchangeMgrUnSolvedClick
        ' Same test, run with False instead of True.
        Call New VTExchangeMgr70.CExchangeMgrLib().TestErrorHandling(False)
    End Sub

#End Region

#Region " IVTMDIMain, the 3-D world's events "

    ' The main window's form events feed the Direct3D world renderer, which is not rebuilt here
    ' (frmDirectX is a plain stand-in): they do nothing.

    Public Sub HandleCreated(ByVal nWindowID As Short, ByVal hWnd As Integer) Implements IVTMDIMain.HandleCreated
    End Sub

    ''' <summary>
    ''' Also serves IOTProcessCallback, so the process side's calls reach this empty body as well.
    ''' </summary>
    Public Sub PreventShadows(ByVal bRender As Boolean) Implements IVTMDIMain.PreventShadows, IOTProcessCallback.PreventShadows
    End Sub

    Public Sub PresentDirectX() Implements IVTMDIMain.PresentDirectX
    End Sub

    Public Sub DisplayChanged() Implements IVTMDIMain.DisplayChanged
    End Sub

    Public Sub FormMove(ByVal nWindowID As Short) Implements IVTMDIMain.FormMove
    End Sub

    Public Sub FormResize(ByVal nWindowID As Short) Implements IVTMDIMain.FormResize
    End Sub

    Public Sub FormDblClick(ByVal nWindowID As Short) Implements IVTMDIMain.FormDblClick
    End Sub

    ''' <summary>
    ''' The ByRef arguments are left unchanged, so the caller gets back the values it passed.
    ''' </summary>
    Public Sub FormMouseDown(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseDown
    End Sub

    Public Sub FormMouseMove(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseMove
    End Sub

    Public Sub FormMouseUp(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseUp
    End Sub

    Public Sub FormMouseWheel(ByVal nWindowID As Short, ByVal nButton As Short, ByVal nShift As Short, ByVal nDelta As Integer, ByVal fX As Single, ByVal fY As Single) Implements IVTMDIMain.FormMouseWheel
    End Sub

    Public Sub FormMouseLeave(ByVal nWindowID As Short) Implements IVTMDIMain.FormMouseLeave
    End Sub

    Public Sub FormKeyDown(ByVal nWindowID As Short, ByRef nKeyAscii As Short, ByRef nShift As Short) Implements IVTMDIMain.FormKeyDown
    End Sub

    ''' <summary>
    ''' A key typed on the main window goes to the symbol box.
    ''' </summary>
    Public Sub FormKeyPress(ByVal nWindowID As Short, ByRef nKeyAscii As Short) Implements IVTMDIMain.FormKeyPress
        ' The key code is passed on ByRef, so a change made by the symbol box reaches the main
        ' window's caller. There is no Nothing check on moMainUI.
        moMainUI.txtSymbolKeyPress(nKeyAscii)
    End Sub

#End Region

#Region " IVTMDIMain, not joined yet "

    ''' <summary>
    ''' Logs, once a member, that a call reached a member the core does not carry out yet.
    ''' </summary>
    Private Sub NotJoined(ByVal sMember As String)
        ' The lock covers only the check-and-add step, so two threads reporting the same name log
        ' it only once.
        SyncLock mcolNotJoined
            If Not mcolNotJoined.Add(sMember) Then Exit Sub
        End SyncLock
        ' Logging happens outside the lock, so a slow log does not hold up other callers.
        modOTError.Log("CCoreLib.{0}: not joined yet", sMember)
    End Sub

    ''' <summary>
    ''' One body serves both interfaces, so a call from either side is logged under the same name,
    ''' once.
    ''' </summary>
    Public Sub SubmitLogs() Implements IVTMDIMain.SubmitLogs, IOTProcessCallback.SubmitLogs
        NotJoined("SubmitLogs")
    End Sub

    Public Function FormatSubscriptionsInfo() As String Implements IVTMDIMain.FormatSubscriptionsInfo, IOTProcessCallback.FormatSubscriptionsInfo
        NotJoined("FormatSubscriptionsInfo")
        ' Callers receive Nothing, not an empty string.
        Return Nothing
    End Function

    Public Sub mnuEditBrokerSettingsClick() Implements IVTMDIMain.mnuEditBrokerSettingsClick
        NotJoined("mnuEditBrokerSettingsClick")
    End Sub

    Public Sub mnuEditTradePlansClick() Implements IVTMDIMain.mnuEditTradePlansClick
        NotJoined("mnuEditTradePlansClick")
    End Sub

    Public Sub mnuEditPatternsClick() Implements IVTMDIMain.mnuEditPatternsClick
        NotJoined("mnuEditPatternsClick")
    End Sub

    Public Sub mnuEditToDoListClick() Implements IVTMDIMain.mnuEditToDoListClick
        NotJoined("mnuEditToDoListClick")
    End Sub

    Public Sub mnuEditEliteTraderClick() Implements IVTMDIMain.mnuEditEliteTraderClick
        NotJoined("mnuEditEliteTraderClick")
    End Sub

    Public Sub mnuEditVotePCsClick() Implements IVTMDIMain.mnuEditVotePCsClick
        NotJoined("mnuEditVotePCsClick")
    End Sub

    Public Sub mnuEditVBAClick() Implements IVTMDIMain.mnuEditVBAClick
        NotJoined("mnuEditVBAClick")
    End Sub

    Public Sub mnuExchangeEditClick() Implements IVTMDIMain.mnuExchangeEditClick
        NotJoined("mnuExchangeEditClick")
    End Sub

    Public Sub mnuPopupAddSymbolClick() Implements IVTMDIMain.mnuPopupAddSymbolClick
        NotJoined("mnuPopupAddSymbolClick")
    End Sub

    Public Sub mnuPopupEditTransformMultiplierClick() Implements IVTMDIMain.mnuPopupEditTransformMultiplierClick
        NotJoined("mnuPopupEditTransformMultiplierClick")
    End Sub

    Public Sub mnuPopupPlaybackBookmarksClick() Implements IVTMDIMain.mnuPopupPlaybackBookmarksClick
        NotJoined("mnuPopupPlaybackBookmarksClick")
    End Sub

    Public Sub mnuPopupPlaybackLabmodeClick() Implements IVTMDIMain.mnuPopupPlaybackLabmodeClick
        NotJoined("mnuPopupPlaybackLabmodeClick")
    End Sub

    Public Sub mnuPopupPositionsClosePositionClick() Implements IVTMDIMain.mnuPopupPositionsClosePositionClick
        NotJoined("mnuPopupPositionsClosePositionClick")
    End Sub

    Public Sub mnuPopupPositionsPropertiesClick() Implements IVTMDIMain.mnuPopupPositionsPropertiesClick
        NotJoined("mnuPopupPositionsPropertiesClick")
    End Sub

    Public Sub mnuHolidayEditClick() Implements IVTMDIMain.mnuHolidayEditClick
        NotJoined("mnuHolidayEditClick")
    End Sub

    Public Sub mnuViewFulcrumManagerClick() Implements IVTMDIMain.mnuViewFulcrumManagerClick
        NotJoined("mnuViewFulcrumManagerClick")
    End Sub

    ''' <summary>
    ''' The caption is ignored, and every call is logged under the one name.
    ''' </summary>
    Public Sub mnuFileImportListClick(ByVal sCaption As String) Implements IVTMDIMain.mnuFileImportListClick
        NotJoined("mnuFileImportListClick")
    End Sub

    ''' <summary>
    ''' Neither argument is used, and only the member's name is logged.
    ''' </summary>
    Public Sub mnuFileImportFromOtherProductsClick(ByVal bScans As Boolean, ByVal sFile As String) Implements IVTMDIMain.mnuFileImportFromOtherProductsClick
        NotJoined("mnuFileImportFromOtherProductsClick")
    End Sub

    Public Sub mnuFileImportBrowseClick(ByVal sFile As String) Implements IVTMDIMain.mnuFileImportBrowseClick
        NotJoined("mnuFileImportBrowseClick")
    End Sub

    Public Sub mnuEditSymbolListClick() Implements IVTMDIMain.mnuEditSymbolListClick
        NotJoined("mnuEditSymbolListClick")
    End Sub

    Public Sub mnuEditTransformClick() Implements IVTMDIMain.mnuEditTransformClick
        NotJoined("mnuEditTransformClick")
    End Sub

    Public Sub mnuToolsMoneyZoneClick() Implements IVTMDIMain.mnuToolsMoneyZoneClick
        NotJoined("mnuToolsMoneyZoneClick")
    End Sub

    Public Sub mnuPopupAlertsDeleteClick() Implements IVTMDIMain.mnuPopupAlertsDeleteClick
        NotJoined("mnuPopupAlertsDeleteClick")
    End Sub

    Public Sub mnuPopupAlertsDeleteAllClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllClick
        NotJoined("mnuPopupAlertsDeleteAllClick")
    End Sub

    Public Sub mnuPopupLoadAllDataClick() Implements IVTMDIMain.mnuPopupLoadAllDataClick
        NotJoined("mnuPopupLoadAllDataClick")
    End Sub

    Public Sub mnuPopupAlertsDeleteAllWatchlistItemsClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllWatchlistItemsClick
        NotJoined("mnuPopupAlertsDeleteAllWatchlistItemsClick")
    End Sub

    Public Sub mnuPopupAlertsDeleteAllAcknowledgedClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllAcknowledgedClick
        NotJoined("mnuPopupAlertsDeleteAllAcknowledgedClick")
    End Sub

    Public Sub mnuPopupAlertsDeleteAllUnacknowledgedClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllUnacknowledgedClick
        NotJoined("mnuPopupAlertsDeleteAllUnacknowledgedClick")
    End Sub

    Public Sub mnuPopupFLPlotClick() Implements IVTMDIMain.mnuPopupFLPlotClick
        NotJoined("mnuPopupFLPlotClick")
    End Sub

    Public Sub mnuPopupFLPlotFloatingClick() Implements IVTMDIMain.mnuPopupFLPlotFloatingClick
        NotJoined("mnuPopupFLPlotFloatingClick")
    End Sub

    Public Sub mnuPopupReloadClick() Implements IVTMDIMain.mnuPopupReloadClick
        NotJoined("mnuPopupReloadClick")
    End Sub

    Public Sub mnuPopupReloadAllDataClick() Implements IVTMDIMain.mnuPopupReloadAllDataClick
        NotJoined("mnuPopupReloadAllDataClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorPropertiesClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorPropertiesClick
        NotJoined("mnuPopupLeadingIndicatorPropertiesClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorEnableClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorEnableClick
        NotJoined("mnuPopupLeadingIndicatorEnableClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorSilenceClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorSilenceClick
        NotJoined("mnuPopupLeadingIndicatorSilenceClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorEnableAllClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorEnableAllClick
        NotJoined("mnuPopupLeadingIndicatorEnableAllClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorSilenceAllClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorSilenceAllClick
        NotJoined("mnuPopupLeadingIndicatorSilenceAllClick")
    End Sub

    ''' <summary>
    ''' The map argument is not used.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorAddClockClick(ByVal sMap As String) Implements IVTMDIMain.mnuPopupLeadingIndicatorAddClockClick
        NotJoined("mnuPopupLeadingIndicatorAddClockClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorNewClockClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorNewClockClick
        NotJoined("mnuPopupLeadingIndicatorNewClockClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorRemoveClockClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorRemoveClockClick
        NotJoined("mnuPopupLeadingIndicatorRemoveClockClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorEnableGeometryServerClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorEnableGeometryServerClick
        NotJoined("mnuPopupLeadingIndicatorEnableGeometryServerClick")
    End Sub

    Public Sub mnuPopupLeadingIndicatorDisableGeometryServerClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorDisableGeometryServerClick
        NotJoined("mnuPopupLeadingIndicatorDisableGeometryServerClick")
    End Sub

    Public Sub mnuPopupAddGroupClick() Implements IVTMDIMain.mnuPopupAddGroupClick
        NotJoined("mnuPopupAddGroupClick")
    End Sub

    Public Sub mnuPopupAddToWatchListClick() Implements IVTMDIMain.mnuPopupAddToWatchListClick
        NotJoined("mnuPopupAddToWatchListClick")
    End Sub

    Public Sub mnuPopupRenameGroupClick() Implements IVTMDIMain.mnuPopupRenameGroupClick
        NotJoined("mnuPopupRenameGroupClick")
    End Sub

    Public Sub mnuPopupShowDataSourceClick() Implements IVTMDIMain.mnuPopupShowDataSourceClick
        NotJoined("mnuPopupShowDataSourceClick")
    End Sub

    Public Sub mnuPopupViewOptionChainClick() Implements IVTMDIMain.mnuPopupViewOptionChainClick
        NotJoined("mnuPopupViewOptionChainClick")
    End Sub

    Public Sub mnuRemoveGroupOrSymbolClick() Implements IVTMDIMain.mnuRemoveGroupOrSymbolClick
        NotJoined("mnuRemoveGroupOrSymbolClick")
    End Sub

    Public Sub mnuEditChartOptionsClick() Implements IVTMDIMain.mnuEditChartOptionsClick
        NotJoined("mnuEditChartOptionsClick")
    End Sub

    Public Sub mnuEditNewLeadingIndicatorClick() Implements IVTMDIMain.mnuEditNewLeadingIndicatorClick
        NotJoined("mnuEditNewLeadingIndicatorClick")
    End Sub

    Public Sub mnuEditLeadingIndicatorClick() Implements IVTMDIMain.mnuEditLeadingIndicatorClick
        NotJoined("mnuEditLeadingIndicatorClick")
    End Sub

    ''' <summary>
    ''' Every tick of this timer calls NotJoined, but only the first tick writes a log line; the
    ''' timers below behave the same way.
    ''' </summary>
    Public Sub tmrRenderTimer() Implements IVTMDIMain.tmrRenderTimer
        NotJoined("tmrRenderTimer")
    End Sub

    Public Sub tmrAnimationTimer() Implements IVTMDIMain.tmrAnimationTimer
        NotJoined("tmrAnimationTimer")
    End Sub

    Public Sub tmrProcessSymbolTimer() Implements IVTMDIMain.tmrProcessSymbolTimer
        NotJoined("tmrProcessSymbolTimer")
    End Sub

    Public Sub tmrProcessCmdsTimer() Implements IVTMDIMain.tmrProcessCmdsTimer
        NotJoined("tmrProcessCmdsTimer")
    End Sub

    ''' <summary>
    ''' The Window menu items below, like the rest of this region, only record their first use in
    ''' the log.
    ''' </summary>
    Public Sub mnuWindowHideShowChartsClick() Implements IVTMDIMain.mnuWindowHideShowChartsClick
        NotJoined("mnuWindowHideShowChartsClick")
    End Sub

    Public Sub mnuWindowCloseAllChartsClick() Implements IVTMDIMain.mnuWindowCloseAllChartsClick
        NotJoined("mnuWindowCloseAllChartsClick")
    End Sub

    Public Sub mnuWIndowTileHorizontalClick() Implements IVTMDIMain.mnuWIndowTileHorizontalClick
        NotJoined("mnuWIndowTileHorizontalClick")
    End Sub

    Public Sub mnuWindowTileVerticalClick() Implements IVTMDIMain.mnuWindowTileVerticalClick
        NotJoined("mnuWindowTileVerticalClick")
    End Sub
#End Region

End Class
