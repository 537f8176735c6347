Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' Test > User Interface > Random / Specific Random, run step by step by the main window's
''' testing timer, and the end-of-day update of the profile's daily data by the EOD timer.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' The testing timer's tag while it runs the random user-interface test.
    ''' </summary>
    Private Const UI_RANDOM_TAG As String = "UIRandom"
    Private Const UI_RANDOM_STEPS As Integer = 20
    Private Const UI_RANDOM_INTERVAL As Integer = 500
    Private Const UI_RANDOM_DEFAULT_MENU As String = "Tools"
    ''' <summary>
    ''' The commands the random test leaves out: File > Exit ends the program; the other file,
    ''' settings and folder dialogs and What's New / Registration wait on the user; the runs of
    ''' the Test items would run a run inside a step, this one included.
    ''' </summary>
    Private Shared ReadOnly masUIRandomSkip() As String = {"mnuFileExit", "mnuFileImportData", "mnuEditDataSettings", "mnuEditServerSettings", _
        "mnuEditBackupGroupsLocation", "mnuEditRestoreGroupsLocation", "mnuToolsImportPriorSettings", "mnuToolsOptions", "mnuWhatsNew", _
        "mnuHelpRegistration", "mnuTestUserInterfaceRandom", "mnuTestUserInterfaceSpecificRandom", "mnuTestSmoke", "mnuTestFullTest", _
        "mnuTestAllShortRun", "mnuTestAllFullRun"}

    Private Const INI_SECTION_EOD As String = "EOD Update"
    Private Const INI_ITEM_EOD_LAST_DAY As String = "Last Day"

    Private moUIRandom As Random
    Private mnUIRandomSeed As Integer
    Private mnUIRandomStep As Integer
    Private mcolUIRandomItems As Generic.List(Of ToolStripMenuItem)
    Private mcolUIRandomErrors As Generic.List(Of String)
    Private mbUIRandomAutoTesting As Boolean
    ''' <summary>
    ''' The EOD timer does nothing before this time: a minute on, the close of an exchange still
    ''' trading, or the next day after an update.
    ''' </summary>
    Private mdEODNextCheck As Date

    ''' <summary>
    ''' Test > User Interface > Random: the commands of every menu, in an order drawn from a seed.
    ''' </summary>
    Public Sub mnuTestUserInterfaceRandomClick() Implements IVTMDIMain.mnuTestUserInterfaceRandomClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nSeed As Integer
            If AskUIRandomSeed(nSeed) Then StartUIRandom(nSeed, String.Empty)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Test > User Interface > Specific Random: the commands of one menu the user names by its
    ''' caption (a submenu too); UI_RANDOM_DEFAULT_MENU when the program tests itself.
    ''' </summary>
    Public Sub mnuTestUserInterfaceSpecificRandomClick() Implements IVTMDIMain.mnuTestUserInterfaceSpecificRandomClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sMenu As String = UI_RANDOM_DEFAULT_MENU
            Dim nSeed As Integer
            If Not gbAutoTesting Then sMenu = InputBox(TL("Menu (e.g. Tools, Error Handling):"), TL("User interface specific random"), sMenu).Trim
            If sMenu.Length > 0 AndAlso AskUIRandomSeed(nSeed) Then StartUIRandom(nSeed, sMenu)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' A new seed from the clock, which the user may replace by that of an earlier run; False
    ''' when the user cancels.
    ''' </summary>
    Private Function AskUIRandomSeed(ByRef nSeed As Integer) As Boolean
        nSeed = Environment.TickCount And Integer.MaxValue
        If gbAutoTesting Then Return True
        Return Integer.TryParse(InputBox(TL("Seed (the same one repeats a run):"), TL("User interface random"), CStr(nSeed)), nSeed)
    End Function

    ''' <summary>
    ''' Starts the run of UI_RANDOM_STEPS commands drawn by nSeed from those of the menu captioned
    ''' sMenu (every menu when empty), with gbAutoTesting set so that no message waits.
    ''' </summary>
    Friend Sub StartUIRandom(ByVal nSeed As Integer, ByVal sMenu As String)
        mcolUIRandomItems = New Generic.List(Of ToolStripMenuItem)
        AddUIRandomItems(CType(moMainUI, Form).MainMenuStrip.Items, sMenu, sMenu.Length = 0)
        If mcolUIRandomItems.Count = 0 Then
            ReportTest(TL("User interface random"), TL("The menu %1 has no commands to run.", sMenu))
            Exit Sub
        End If
        moUIRandom = New Random(nSeed)
        mnUIRandomSeed = nSeed
        mnUIRandomStep = 0
        mcolUIRandomErrors = New Generic.List(Of String)
        ' A run started inside a run keeps the setting from before the first.
        If moMainUI.tmrTestingTag <> UI_RANDOM_TAG Then mbUIRandomAutoTesting = gbAutoTesting
        gbAutoTesting = True
        modOTError.Log("User interface random: seed {0}, {1} commands of {2}", nSeed, mcolUIRandomItems.Count, If(sMenu.Length = 0, "every menu", sMenu))
        moMainUI.tmrTestingTag = UI_RANDOM_TAG
        moMainUI.tmrTestingInterval = UI_RANDOM_INTERVAL
        moMainUI.tmrTestingEnabled = True
    End Sub

    ''' <summary>
    ''' Adds the commands (items without a submenu) of colItems that are not skipped, those in the
    ''' menu captioned sMenu only unless bInMenu.
    ''' </summary>
    Private Sub AddUIRandomItems(ByVal colItems As ToolStripItemCollection, ByVal sMenu As String, ByVal bInMenu As Boolean)
        For Each oItem As ToolStripMenuItem In colItems.OfType(Of ToolStripMenuItem)()
            Dim bIn As Boolean = bInMenu OrElse String.Equals(oItem.Text.Replace("&", String.Empty), sMenu, StringComparison.OrdinalIgnoreCase)
            If oItem.DropDownItems.Count > 0 Then
                AddUIRandomItems(oItem.DropDownItems, sMenu, bIn)
            ElseIf bIn AndAlso Array.IndexOf(masUIRandomSkip, oItem.Name) < 0 Then
                mcolUIRandomItems.Add(oItem)
            End If
        Next oItem
    End Sub

    ''' <summary>
    ''' One step of the random test: clicks the next command drawn and notes whether it logged an
    ''' error. The timer stops during the step, so that no step starts inside another.
    ''' </summary>
    Public Sub tmrTestingTimer() Implements IVTMDIMain.tmrTestingTimer
        Dim sNativeInfo As String = String.Empty
        If moMainUI.tmrTestingTag <> UI_RANDOM_TAG Then Exit Sub
        moMainUI.tmrTestingEnabled = False
        Try
            mnUIRandomStep += 1
            Dim oItem As ToolStripMenuItem = mcolUIRandomItems(moUIRandom.Next(mcolUIRandomItems.Count))
            modOTError.Log("User interface random: step {0}, {1}", mnUIRandomStep, oItem.Name)
            modOTError.ResetError()
            oItem.PerformClick()
            If modOTError.ErrorOccurred() Then mcolUIRandomErrors.Add(oItem.Name)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        If mnUIRandomStep < UI_RANDOM_STEPS Then
            moMainUI.tmrTestingEnabled = True
            Exit Sub
        End If
        moMainUI.tmrTestingTag = String.Empty
        gbAutoTesting = mbUIRandomAutoTesting
        ReportTest(TL("User interface random"), TL("Seed %1, %2 commands run, %3 raised errors: %4", mnUIRandomSeed, mnUIRandomStep, mcolUIRandomErrors.Count, String.Join(", ", mcolUIRandomErrors)))
    End Sub

    ''' <summary>
    ''' The end-of-day update, once a day after the close of the exchanges of the profile's
    ''' symbols: adds to the data store the daily bars the feed brought that it lacks. The day
    ''' done is kept in the settings.
    ''' </summary>
    Public Sub tmrEODUpdateTimer() Implements IVTMDIMain.tmrEODUpdateTimer
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dNow As Date = goGlobals.OT_Now
            If dNow < mdEODNextCheck Then Exit Sub
            mdEODNextCheck = dNow.AddMinutes(1)
            If goGlobals.goIni.LoadData(INI_SECTION_EOD, INI_ITEM_EOD_LAST_DAY, Date.MinValue) >= dNow.Date Then
                mdEODNextCheck = dNow.Date.AddDays(1)
                Exit Sub
            End If

            Dim oWorld As CWorld = CType(goWorld, CWorld)
            Dim nBars As Integer
            If oWorld.NumSymbols = 0 Then Exit Sub
            For i As Integer = 0 To oWorld.NumSymbols - 1
                Dim oData As VTProcess70.CRTData = oWorld.SymbolData(i)
                Dim oTP As INSTradePeriodPC = oData.TP(enuPeriodicity.enuPeriodDaily, 1)
                If oTP Is Nothing Then Continue For
                ' The exchange's time now and the last close of its trade day, in its time zone.
                Dim dExchangeNow As Date = CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).TimeZoneMgr.ConvertDate(dNow, enuNSTimeZone.enuTZSystem, oTP.TimeZone, True)
                Dim dClose As Date = oTP.MakeCloseDate(dExchangeNow)
                If dExchangeNow < dClose Then
                    mdEODNextCheck = dNow.Add(dClose - dExchangeNow)
                    Exit Sub
                End If
                nBars += AddNewDailyBars(oData, dClose.Date)
            Next i
            mdEODNextCheck = dNow.Date.AddDays(1)
            goGlobals.goIni.SaveData(INI_SECTION_EOD, INI_ITEM_EOD_LAST_DAY, dNow.Date)
            modOTError.Log("EOD update: {0} daily bars of {1} symbols added to the data store", nBars, oWorld.NumSymbols)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the symbol's daily bars dated after the store's last one, up to the day dDay; returns
    ''' how many.
    ''' </summary>
    Private Function AddNewDailyBars(ByVal oData As VTProcess70.CRTData, ByVal dDay As Date) As Integer
        Dim oDP As IOTDP = oData.DP(enuPeriodicity.enuPeriodDaily, 1)
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim dLastUpdated As Date
        Dim colNew As New Generic.List(Of Integer)

        If oDP Is Nothing Then Return 0
        Dim nStored As Integer = goGlobals.goLoadSave.LoadData(oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType, String.Empty, goWorld.ProfileMode, 0, Nothing, enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
        Dim dLast As Date = If(nStored > 0, adDate(nStored - 1), Date.MinValue)
        For j As Integer = 0 To oDP.NumRec - 1
            If oDP.Date(j) > dLast AndAlso oDP.Date(j).Date <= dDay Then colNew.Add(j)
        Next j
        If colNew.Count = 0 Then Return 0

        goGlobals.goLoadSave.SaveData(oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType, oData.Name, String.Empty, goWorld.ProfileMode, enuPeriodicity.enuPeriodDaily, 1, True, colNew.Count, _
            colNew.Select(Function(j) oDP.Date(j)).ToArray, colNew.Select(Function(j) oDP.Open(j)).ToArray, colNew.Select(Function(j) oDP.High(j)).ToArray, colNew.Select(Function(j) oDP.Low(j)).ToArray, _
            colNew.Select(Function(j) oDP.Close(j)).ToArray, colNew.Select(Function(j) oDP.Volume(j)).ToArray, colNew.Select(Function(j) oDP.OpenInt(j)).ToArray, 0)
        Return colNew.Count
    End Function

End Class
