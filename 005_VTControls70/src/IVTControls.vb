' Declares the COM contract between controls and their host. IVTControls is what each control
' exposes: geometry, appearance, texture style, docking, sliding and selection. IVTControlsClient
' is the callback a host hands to Advise, so controls can ask it to show or hide tooltips and can
' report clicks, silencing and drag starts. The fixed Guid attributes give both interfaces stable
' COM identities.
Imports System.Runtime.InteropServices
Imports stdole
Imports VTBase70

<Guid("D28FC471-BAC3-473c-9F0D-D0DB1C51A2FE")>
Public Interface IVTControls
    ''' <summary>
    ''' Values start at 0 and rise by one, so each style indexes gaoTexture directly.
    ''' </summary>
    Enum enuTextureID
        enuTextureButtonPlain
        enuTextureButtonRound
        enuTextureCloseButton
        enuTextureToolTip
        enuTextureHScrollbar
        enuTextureVScrollbar
        enuTextureCheckBox
        enuTextureCheckboxRound
        enuTextureCheckMark
        enuTextureOptionButton
        enuTextureOptionButtonRound
        enuTextureComboBox
        enuTextureFrame
        enuTextureFrameThin
        enuTextureWhiteSquare
        enuTextureRTStatus
        enuTextureMarker
        enuTextureLocks
        enuTextureVolume
        enuTextureToolbarButtonRight
        enuTextureToolbarButtonLeft
        enuTextureToolbarButtonTop
        enuTextureToolbarButtonBottom
        ''' <summary>
        ''' nMaxTexture is the count of styles (23), not a style itself; it sizes gaoTexture.
        ''' </summary>
        nMaxTexture
    End Enum
    Enum enuSlidingState
        enuSlidingStateRestored
        enuSlidingStateMinimizing
        enuSlidingStateMinimized
        enuSlidingStateRestoring
    End Enum
    Enum enuControlTypes
        ''' <summary>
        ''' Numbering starts at 1, so 0 is not a valid control type.
        ''' </summary>
        enuControlsButton = 1
        enuControlsToolTip
        enuControlsLabel
        enuControlsHScrollbar
        enuControlsVScrollbar
        enuControlsCheckbox
        enuControlsComboBox
        enuControlsOptionButton
        enuControlsFrame
        enuControlsStatusbar
        enuControlsGrid
        enuControlsClock
        enuControlsDisplayColors
        enuControlsWorldGrid
        enuControlsAlerts
        enuControlsChartBook
        enuControlsFL
        enuControlsLayout
    End Enum
    ''' <summary>
    ''' The values 0, 1 and 2 match VB's vbLeftJustify, vbRightJustify and vbCenter constants.
    ''' </summary>
    Enum enuAlignment
        ' This enumeration has to be the same as VB!
        vbLeftJustify
        vbRightJustify
        vbCenter
    End Enum
    Sub Advise(ByVal oClient As IVTControlsClient)
    ReadOnly Property ControlType() As enuControlTypes
    Property Left() As Single
    Property Top() As Single
    Property Width() As Single
    Property Height() As Single
    Property Name() As String
    Property Parent() As IVTControls
    Property Caption() As String
    Property ToolTip() As String
    Property Visible() As Boolean
    Property Enabled() As Boolean
    Property Font() As Font
    Property BackColor() As Integer
    Property ForeColor() As Integer
    Property Alignment() As enuAlignment
    Property Style() As enuTextureID
    Property Align() As Short
    Property DockedControl() As IVTControls
    ReadOnly Property SlidingState() As enuSlidingState
    Function Reset() As Boolean

    Sub ResetSelection(ByVal oSource As IVTControls)
    Sub Blink(ByVal bActive As Boolean)
    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
    ''' <summary>
    ''' Because sName is ByRef, an implementation can pass a name back alongside the Boolean result.
    ''' </summary>
    Function Dirty(ByRef sName As String) As Boolean
    Sub Slide(ByVal bIn As Boolean)
    Function DropSupported(ByVal fX As Single, ByVal fY As Single) As Boolean

    Sub ClearOptionGroup(ByVal oControlClicked As IVTControls)
End Interface

''' <summary>
''' Every callback except HideToolTip and ShowToolTip identifies the control by its Name string.
''' HideToolTip passes the control itself, and ShowToolTip passes the tip text and a position.
''' </summary>
<Guid("A6E449B5-F381-49f9-B432-70DDCDD216FE")>
Public Interface IVTControlsClient
    Sub ShowToolTip(ByVal sToolTipText As String, ByVal fX As Single, ByVal fY As Single)
    Sub HideToolTip(ByVal oControl As IVTControls)
    Sub SetClickedClock(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal sName As String, ByVal bAlertActive As Boolean, ByVal bAlertsEnabled As Boolean, ByVal bAlertsVisible As Boolean, ByVal bShowChart As Boolean)
    Sub Click(ByVal sName As String)
    Sub Slience(ByVal sName As String)
    Sub DragDropStart(ByVal sName As String)
End Interface
