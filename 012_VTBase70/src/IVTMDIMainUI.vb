' Declares the COM-visible contract through which other components drive the main MDI window
' without holding the form itself. Through it they show and close the window, create DirectX child
' windows that come back as IWindowInfo objects, and refresh menus, symbol lists, profiles and the
' recent-file list. They also switch timers and play WAV sounds. State is exposed as one Get/Set
' property per menu item, symbol text box attribute or timer, so a caller changes a single control
' per call. Geometry goes through Move, Size and the Scale members, which report and convert
' values in the form's scale units.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid keeps the interface identity stable for COM clients; changing it, or reordering
''' the members, breaks clients built against the current layout.
''' </summary>
<Guid("39396D15-60A9-4485-B153-C42DD6545FF1")> _
Public Interface IVTMDIMainUI
    '***************************************************************************************
    'METHODS
    Sub Show()
    Sub CloseMe()
    Sub CloseAllFloatingCharts()
    ''' <summary>
    ''' Returns the new child window as an IWindowInfo, the same type CloseForm takes, so the caller
    ''' keeps this object to close that window later.
    ''' </summary>
    Function CreateDirectXForm(ByVal nWindowID As Short, ByVal sTitle As String) As IWindowInfo
    Sub CloseForm(ByVal oFrm As IWindowInfo)
    Sub KillTheApp()
    Function GetIWindowInfo() As IWindowInfo
    Sub Refresh()
    Sub UpdateRecentFileList(ByVal sProfilePath As String)
    ''' <summary>
    ''' All four feature flags travel in every call, so changing one of them means passing the
    ''' current values of the other three.
    ''' </summary>
    Sub UpdateMenuStatus(ByVal bGeometryServer As Boolean, ByVal bFulcrum As Boolean, ByVal bNClub As Boolean, ByVal bMoneyZone As Boolean)
    'InitializeManuals
    Sub InitializeManuals()
    Sub InitializeSymbolLists(ByVal bOmniScansInitialized As Boolean)
    Sub InitializeProfileList()
    ''' <summary>
    ''' asProgIDs is ByRef, so the implementation may resize or replace the caller's array.
    ''' </summary>
    Sub InitializeTestMenus(ByRef asProgIDs() As String)
    Sub EnableTimers(ByVal bEnable As Boolean)
    '*****************************************************************************************
    'Menu Enable property in Enterprise mode disables access to the menus.  As a result,
    'we need to disable them before coming into LabMode and re-enable doesn't re-enable all the
    'submenus.  Thus, we need to replace EnableMenusForLabMode function with the code below.....
    Sub EnableMenus(ByVal bEnable As Boolean, ByVal bPro As Boolean, ByVal bEliteTrader As Boolean)
    ''' <summary>
    ''' Takes only the one flag, without the bPro and bEliteTrader flags that EnableMenus needs.
    ''' </summary>
    Sub EnableMenusForLabmode(ByVal bEnable As Boolean)
    Sub SetProfileCaption(ByVal sProfile As String, ByVal sProfilePath As String, ByVal bOpen As Boolean)

    'AUDIO
    Sub PlayWAVFile(ByVal sPath As String)
    Sub StopWAVFile()


    '***************************************************************************************
    'PROPERTIES
    Property WindowState() As Integer
    Property Caption() As String
    Sub Move(ByVal fX As Single, ByVal fY As Single)
    Sub Size(ByVal fWidth As Single, ByVal fHeight As Single)
    ReadOnly Property ScaleLeft() As Single
    ReadOnly Property ScaleTop() As Single
    ReadOnly Property ScaleWidth() As Single
    ReadOnly Property ScaleHeight() As Single
    ''' <summary>
    ''' Converts fX between two scale modes given as Short codes; ScaleY does the same for vertical
    ''' values.
    ''' </summary>
    Function ScaleX(ByVal fX As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single
    Function ScaleY(ByVal fY As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single

    ' Methods move here until being able to port MDIMain to the IVTMDIMainUIPopup
    '------------------------------------------------------
    '----SYMBOL FINDER PROPERTIES AND EVENTs
    '------------------------------------------------------
    Sub txtSymbolKeyPress(ByVal nKey As Short)
    Sub txtSymbolMove(ByVal fX As Single, ByVal fY As Single)
    Sub txtSymbolSize(ByVal fWidth As Single, ByVal fHeight As Single)

    '***************************************************************************************
    'Properties
    Property mnuTestVisible() As Boolean
    Property mnuFileImportDataVisible() As Boolean
    Property mnuViewBrokerageChecked() As Boolean
    Property mnuViewPositionsChecked() As Boolean

    Property mnuToolsInitializeDatafeedCaption() As String
    Property mnuToolsInitializeDatafeedEnabled() As Boolean
    Property mnuToolsDisconnectEnabled() As Boolean
    'Menu visibility
    Property mnuViewChartsChecked() As Boolean
    Property mnuViewListChecked() As Boolean
    Property mnuViewList2Checked() As Boolean
    Property mnuViewPlaybackFeatureChecked() As Boolean
    Property mnuViewPatternsFeatureChecked() As Boolean
    'Locale settings
    Property mnuTestLocaleResetToEnglishChecked() As Boolean
    Property mnuTestLocaleSetToInternationalChecked() As Boolean
    '------------------------------------------------------
    '----SYMBOL FINDER PROPERTIES 
    '------------------------------------------------------
    Property txtSymbolText() As String
    Property txtSymbolEnabled() As Boolean
    Property txtSymbolVisible() As Boolean
    Property txtSymbolBackColor() As Integer
    '------------------------------------------------------
    '----TIMERS PROPERTIES 
    '------------------------------------------------------
    'Main Toolbar Timers
    Property tmrProcessCmdsEnabled() As Boolean
    Property tmrRenderEnabled() As Boolean
    Property tmrEODUpdateEnabled() As Boolean
    'Display zoom factor timers
    Property tmrTestingEnabled() As Boolean
    Property tmrTestingTag() As String
    Property tmrTestingInterval() As Integer

    'Map timers
    Property tmrAnimationEnabled() As Boolean
    Property tmrRenderInterval() As Integer
    Property tmrProcessSymbolEnabled() As Boolean
    Property tmrExitEnabled() As Boolean


End Interface
