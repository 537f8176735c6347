' Declares the contracts, identified for COM, that link a launcher, the executable library and the
' main window. IVTLaunch.LaunchVT receives an IVTEXE. That object's Init takes the IVTMDIMain
' logic, and its CreateMainForm returns the IVTMDIMainUI side. IVTMDIMain then receives form
' events tagged with a window ID, menu clicks and timer ticks. It also exposes status, shutdown
' and self-test entry points.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

#Region "Transform Hierarchy"

#End Region

<Guid("EFFBACEB-5F74-45B4-8A4A-BCDEE3CE9F51")>
Public Interface IVTEXE
    Sub Init(ByVal oConverted As IVTMDIMain)
    Function CreateMainForm() As IVTMDIMainUI
End Interface

<Guid("17F780A8-9FE1-4C21-B7A9-52B428F6A680")>
Public Interface IVTLaunch
    ''' <summary>
    ''' The command arguments arrive as a single string, so any splitting into separate arguments is
    ''' left to the implementer.
    ''' </summary>
    Sub PreInit(ByVal sAppPath As String, ByVal sCommandArgs As String)
    Function LaunchVT(ByVal oLib As IVTEXE) As Boolean
End Interface

<Guid("E55E805C-88E1-4C1C-B167-6F5C7955B538")>
Public Interface IVTMDIMain
    ''' <summary>
    ''' Typed Object and read-only. Under Option Strict Off, callers reach its members by late
    ''' binding.
    ''' </summary>
    ReadOnly Property GetgoGlobals() As Object
    ''' <summary>
    ''' Reports both flags through ByRef Booleans instead of a return value, so callers must pass
    ''' variables to receive them.
    ''' </summary>
    Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean)
    Sub CloseVT(ByVal nMethod As enumShutdownMethod)
    ''' <summary>
    ''' Both test runs return a Boolean plus a diagnostic message and the total run time through
    ''' ByRef parameters. RunFullTest adds a third ByRef string.
    ''' </summary>
    Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
    Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean
    Sub FormLoad()
    Sub SubmitLogs()
    ''' <summary>
    ''' The window ID is a Short, matching the nWindowID that every Form event below takes.
    ''' </summary>
    Sub HandleCreated(ByVal nWindowID As Short, ByVal hWnd As Integer)
    Sub PreventShadows(ByVal bRender As Boolean)
    Sub PresentDirectX()
    Sub DisplayChanged()
    Sub FormMove(ByVal nWindowID As Short)
    Sub FormResize(ByVal nWindowID As Short)
    Sub FormDblClick(ByVal nWindowID As Short)
    ''' <summary>
    ''' Mouse down, move and up take button, shift and coordinates ByRef, so the implementation can
    ''' change the caller's values. FormMouseWheel takes them ByVal, so changes there stay local.
    ''' </summary>
    Sub FormMouseDown(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseMove(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseUp(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseWheel(ByVal nWindowID As Short, ByVal nButton As Short, ByVal nShift As Short, ByVal nDelta As Integer, ByVal fX As Single, ByVal fY As Single)
    Sub FormMouseLeave(ByVal nWindowID As Short)
    ''' <summary>
    ''' Key down and key press take the key code ByRef, so the implementation can rewrite the value
    ''' the calling form sees.
    ''' </summary>
    Sub FormKeyDown(ByVal nWindowID As Short, ByRef nKeyAscii As Short, ByRef nShift As Short)
    Sub FormKeyPress(ByVal nWindowID As Short, ByRef nKeyAscii As Short)
    Function FormatSubscriptionsInfo() As String
    Sub mnuEditBrokerSettingsClick()
    Sub mnuEditTradePlansClick()
    Sub mnuEditPatternsClick()
    Sub mnuEditToDoListClick()
    Sub mnuEditEliteTraderClick()
    Sub mnuEditVotePCsClick()
    Sub mnuEditVBAClick()
    Sub mnuExchangeEditClick()
    Sub mnuFileImportDataClick()
    Sub mnuPopupAddSymbolClick()
    Sub mnuPopupEditTransformMultiplierClick()
    Sub mnuPopupPlaybackBookmarksClick()
    Sub mnuPopupPlaybackLabmodeClick()
    Sub mnuPopupPositionsClosePositionClick()
    Sub mnuPopupPositionsPropertiesClick()
    Sub mnuPrintReportsClick()
    Sub mnuToolsClick()
    Sub mnuHelpDalrizaClubClick()
    Sub mnuHolidayEditClick()
    Sub mnuViewBrokerageClick()
    Sub mnuViewPositionsClick()
    Sub mnuViewFulcrumManagerClick()
    ''' <summary>
    ''' Most menu handlers take no arguments. The file-menu handlers here receive a profile name, a
    ''' caption or a file path from the caller.
    ''' </summary>
    Sub mnuFileDeleteClick(ByVal sProfile As String)
    Sub mnuFileNewClick(ByVal sProfile As String)
    Sub mnuFileOpenClick(ByVal sProfile As String)
    Sub mnuFileOpenProfileClick(ByVal sProfileName As String)
    Sub mnuFileImportListClick(ByVal sCaption As String)
    Sub mnuFileImportFromOtherProductsClick(ByVal bScans As Boolean, ByVal sFile As String)
    Sub mnuFileImportBrowseClick(ByVal sFile As String)
    Sub mnuFileSaveAsClick(ByVal sProfile As String)
    Sub mnuEditSymbolListClick()
    Sub mnuEditTransformClick()
    Sub mnuToolsOptionsClick()
    Sub mnuToolsImportPriorSettingsClick()
    Sub mnuToolsMoneyZoneClick()
    Sub mnuToolsInitializeDatafeedClick()
    Sub mnuToolsDisconnectClick()
    Sub mnuToolsEnableGeometryServerClick()
    Sub mnuToolsDisableGeometryServerClick()
    ''' <summary>
    ''' The only help handler that takes an argument: the path passed in from the caller.
    ''' </summary>
    Sub mnuHelpManualClick(ByVal sPath As String)
    Sub mnuHelpContentsClick()
    Sub mnuHelpIndicatorsSystemsClick()
    Sub mnuWhatsNewClick()
    Sub mnuHelpTutorialsClick()
    Sub mnuHelpVisualTraderHomeClick()
    Sub mnuHelpTechnicalSupportClick()
    Sub mnuHelpForumClick()
    Sub mnuHelpRegistrationClick()
    Sub mnuHelpAboutClick()
    ''' <summary>
    ''' All test-menu handlers, including the Solved and Unsolved error-handling pairs for each
    ''' area, take no arguments. The one exception is mnuTestMeasurementSpecificClick, which takes a
    ''' measurement name.
    ''' </summary>
    Sub mnuTestAllFullRunClick()
    Sub mnuTestAllShortRunClick()
    Sub mnuTestAlertsClick()
    Sub mnuTestChartBookClick()
    Sub mnuTestChartingClick()
    Sub mnuTestDataFeedsClick()
    Sub mnuTestSizingClick()
    Sub mnuTestSmokeClick()
    Sub mnuTestFullTestClick()
    Sub mnuTestTBOsClick()
    Sub mnuTestProfilesClick()
    Sub mnuTestLocaleSetToInternationalClick()
    Sub mnuTestLocaleResetToEnglishClick()
    Sub mnuTestEditListClick()
    Sub mnuTestErrorHandlingSolvedClick()
    Sub mnuTestErrorHandlingUnsolvedClick()
    Sub mnuTestErrorHandlingExchangeMgrSolvedClick()
    Sub mnuTestErrorHandlingExchangeMgrUnSolvedClick()
    Sub mnuTestErrorHandlingGraphsSolvedClick()
    Sub mnuTestErrorHandlingGraphsUnsolvedClick()
    Sub mnuTestErrorHandlingIndicatorSolvedClick()
    Sub mnuTestErrorHandlingIndicatorUnsolvedClick()
    Sub mnuTestErrorHandlingMeasureSolvedClick()
    Sub mnuTestErrorHandlingMeasureUnsolvedClick()
    Sub mnuTestErrorHandlingLoadSaveSolvedClick()
    Sub mnuTestErrorHandlingLoadSaveUnsolvedClick()
    Sub mnuTestErrorHandlingControlsSolvedClick()
    Sub mnuTestErrorHandlingControlsUnsolvedClick()
    Sub mnuTestErrorHandlingReportingEngineSolvedClick()
    Sub mnuTestErrorHandlingReportingEngineUnsolvedClick()
    Sub mnuTestExchangeInfoClick()
    Sub mnuTestFileMenusClick()
    Sub mnuTestGraphicalObjectsClick()
    Sub mnuTestIndicatorsClick()
    Sub mnuTestLinksClick()
    Sub mnuTestTransformsClick()
    Sub mnuTestMeasurementsAllShortRunClick()
    Sub mnuTestMeasurementsAllFullRunClick()
    Sub mnuTestMeasurementSpecificClick(ByVal sMeasurement As String)
    Sub mnuTestUserInterfaceRandomClick()
    Sub mnuTestUserInterfaceSpecificRandomClick()
    Sub mnuTestPageUpDownClick()
    ''' <summary>
    ''' Timer handlers are plain argument-free Subs, so the host's timer events call into them
    ''' without passing any event data.
    ''' </summary>
    Sub tmrEODUpdateTimer()
    Sub tmrTestingTimer()
    Sub mnuPopupAlertsDeleteClick()
    Sub mnuPopupAlertsDeleteAllClick()
    Sub mnuPopupLoadAllDataClick()
    Sub mnuPopupAlertsDeleteAllWatchlistItemsClick()
    Sub mnuPopupAlertsDeleteAllAcknowledgedClick()
    Sub mnuPopupAlertsDeleteAllUnacknowledgedClick()
    Sub mnuPopupFLPlotClick()
    Sub mnuPopupFLPlotFloatingClick()
    Sub mnuPopupReloadClick()
    Sub mnuPopupReloadAllDataClick()
    Sub mnuPopupLeadingIndicatorPropertiesClick()
    Sub mnuPopupLeadingIndicatorEnableClick()
    Sub mnuPopupLeadingIndicatorSilenceClick()
    Sub mnuPopupLeadingIndicatorEnableAllClick()
    Sub mnuPopupLeadingIndicatorSilenceAllClick()
    ''' <summary>
    ''' The only leading-indicator handler that takes an argument, a map name as a string.
    ''' </summary>
    Sub mnuPopupLeadingIndicatorAddClockClick(ByVal sMap As String)
    Sub mnuPopupLeadingIndicatorNewClockClick()
    Sub mnuPopupLeadingIndicatorRemoveClockClick()
    Sub mnuPopupLeadingIndicatorEnableGeometryServerClick()
    Sub mnuPopupLeadingIndicatorDisableGeometryServerClick()
    Sub mnuPopupPlaybackPropertiesClick()
    Sub mnuPopupPlaybackPauseClick()
    Sub mnuPopupPlaybackPlayClick()
    Sub mnuPopupPlaybackStopClick()
    Sub mnuPopupAddGroupClick()
    Sub mnuPopupAddToWatchListClick()
    Sub mnuPopupRenameGroupClick()
    Sub mnuPopupShowDataSourceClick()
    Sub mnuPopupViewOptionChainClick()
    Sub mnuRemoveGroupOrSymbolClick()
    Sub mnuPopupChartBookAddClick()
    Sub mnuPopupChartBookDeleteClick()
    Sub mnuPopupChartBookNewPageClick()
    Sub mnuPopupChartBookCopyLayoutClick()
    Sub mnuPopupChartBookRenameClick()
    Sub mnuPopupChartBookPrintClick()
    Sub mnuFileExitClick()
    Sub mnuViewCheckSpeedClick()
    Sub mnuEditDataSettingsClick()
    Sub mnuEditBackupGroupsLocationClick()
    Sub mnuEditRestoreGroupsLocationClick()
    Sub mnuEditResetGroupsLocationClick()
    Sub mnuEditServerSettingsClick()
    Sub mnuViewChartsClick()
    Sub mnuViewListClick()
    Sub mnuViewList2Click()
    Sub mnuEditMapOptionsClick()
    Sub mnuEditChartOptionsClick()
    Sub mnuEditNewLeadingIndicatorClick()
    Sub mnuEditLeadingIndicatorClick()
    Sub mnuViewPlaybackFeatureClick()
    Sub mnuViewPatternsFeatureClick()
    Sub mnuViewResetClick()
    ''' <summary>
    ''' Receives the symbol text rather than a key code, unlike FormKeyPress.
    ''' </summary>
    Sub txtSymbolKeyPress(ByVal sSymbol As String)
    ''' <summary>
    ''' Two flags control whether the symbol must already be in the profile and whether it is added
    ''' when it is not.
    ''' </summary>
    Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)
    ''' <summary>
    ''' Render, animation, symbol-processing and command-processing timers each have their own
    ''' handler, so each can be driven independently.
    ''' </summary>
    Sub tmrRenderTimer()
    Sub tmrAnimationTimer()
    Sub tmrProcessSymbolTimer()
    Sub tmrProcessCmdsTimer()
    ''' <summary>
    ''' Window-menu handlers for showing, closing and tiling charts take no arguments.
    ''' </summary>
    Sub mnuWindowHideShowChartsClick()
    Sub mnuWindowCloseAllChartsClick()
    Sub mnuWIndowTileHorizontalClick()
    Sub mnuWindowTileVerticalClick()
End Interface
