' Declares the COM-visible contract for the main window's context menus. Each Popup method shows
' one menu, and each mnuPopup property reads or writes the Visible, Enabled or Checked state of a
' single menu or item. PopupAlertsMenu receives all of its item states as nine parameters in one
' call. The other Popup methods take none, so their items are adjusted only through the
' properties.
Imports System.Runtime.InteropServices

''' <summary>
''' Fixed Guid for COM identity; changing it breaks clients built against this interface.
''' </summary>
<Guid("92DC9CE2-9A9F-4f19-ADAC-076890182141")> _
Public Interface IVTMDIMainUIPopup
    '***************************************************************************************
    'METHODS
    'Popup menus 
    '------------------------------------------------------
    Sub PopupAlertsMenu(ByVal bDeleteEnabled As Boolean, ByVal bDeleteAllVisible As Boolean, ByVal bDeleteAllEnabled As Boolean, ByVal bDeleteAllAcknowledgedVisible As Boolean, ByVal bDeleteAllAcknowledgedEnabled As Boolean, ByVal bDeleteAllUnAcknowledgedVisible As Boolean, ByVal bDeleteAllUnAcknowledgedEnabled As Boolean, ByVal bDeleteAllWatchlistItemsVisible As Boolean, ByVal bDeleteAllWatchlistItemsEnabled As Boolean)
    Sub PopupTransformMultiplierMenu()
    Sub PopupPositionsMenu()
    Sub PopupPlaybackMenu()
    '------------------------------------------------------
    Sub PopupFLMenu()
    Sub PopupChartBookMenu()
    Sub PopupLeadingIndicatorMenu()
    '***************************************************************************************
    'PROPERTIES
    Property mnuPopupVisible() As Boolean
    ''' <summary>
    ''' Covers the popup as a whole; the Visible properties that follow act on one submenu or item
    ''' each.
    ''' </summary>
    Property mnuPopupPositionsClosePositionVisible() As Boolean
    Property mnuPopupAlertsVisible() As Boolean
    Property mnuPopupChartBookVisible() As Boolean
    Property mnuPopupLeadingIndicatorVisible() As Boolean
    Property mnuPopupPlaybackVisible() As Boolean
    Property mnuPopupTransformMultiplierVisible() As Boolean
    Property mnuPopupPositionsVisible() As Boolean
    Property mnuPopupPlaybackLabmodeChecked() As Boolean
    Property mnuPopupPlaybackSeparator2Visible() As Boolean
    Property mnuPopupPlaybackLabmodeVisible() As Boolean
    Property mnuPopupAddToWatchListEnabled() As Boolean
    Property mnuPopupRenameGroupEnabled() As Boolean
    Property mnuPopupViewOptionChainEnabled() As Boolean
    '------------------------------------------------------
    '----POPUP FOCUS LIST PROPERTIES 
    '------------------------------------------------------
    'Leading Indicator Popup
    Property mnuPopupLeadingIndicatorEnableEnabled() As Boolean
    ''' <summary>
    ''' Enabled, Checked and Visible are separate properties, so an item can be checked yet
    ''' disabled.
    ''' </summary>
    Property mnuPopupLeadingIndicatorSilenceEnabled() As Boolean
    Property mnuPopupLeadingIndicatorEnableAllEnabled() As Boolean
    Property mnuPopupLeadingIndicatorSilenceAllEnabled() As Boolean
    Property mnuPopupLeadingIndicatorPropertiesEnabled() As Boolean
    Property mnuPopupLeadingIndicatorRemoveClockEnabled() As Boolean
    Property mnuPopupLeadingIndicatorEnableChecked() As Boolean
    Property mnuPopupLeadingIndicatorEnableAllChecked() As Boolean
    ''' <summary>
    ''' Enable and Disable for GeometryServer are two separate items, each with its own Visible
    ''' flag.
    ''' </summary>
    Property mnuPopupLeadingIndicatorEnableGeometryServerVisible() As Boolean
    Property mnuPopupLeadingIndicatorDisableGeometryServerVisible() As Boolean
    'Chart Book Popup
    Property mnuPopupChartBookRenameEnabled() As Boolean
    Property mnuPopupChartBookDeleteEnabled() As Boolean
    Property mnuPopupChartBookCopyLayoutEnabled() As Boolean

End Interface
