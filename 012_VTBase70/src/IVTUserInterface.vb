' Declares the COM contract for display preferences: loading and saving them, building the
' transform UI, rendering, and Get/Set properties for signal visibility, lighting, text, opacity,
' grid and blink timing.
Imports System.Runtime.InteropServices

<Guid("CB45E319-1A94-4898-8478-9E4A446B879E")> _
Public Interface IVTUserInterface

    ReadOnly Property PatternPower() As enuPatternPower

    '***************************************************************************************
    'METHODS
    Sub LoadUserPreferences()
    Sub SaveUserPreferences()
    Sub InitializeTransformUI(ByVal bCreateControls As Boolean)
    Function Render() As Integer
    Sub LoadClockSettings(ByVal sKey As String)
    '***************************************************************************************
    'PROPERTIES

    Property DisplayDebugColors As Boolean
    Property AutoSortPlateCylinders As Boolean
    Property DisplayTooltips As Boolean
    Property DisplayExitSignals As Boolean
    Property DisplayInTradeSignals As Boolean
    Property DisplayNewSignals As Boolean
    Property DisplayReinforcedSignals As Boolean

    Property D3DAmbientLight As Integer

    Property TextColor As Integer
    ''' <summary>
    ''' Opaqueness values are Single and are kept separately for planes, groups and chart books.
    ''' </summary>
    Property Opaqueness As Single
    Property PlaneOpaqueness As Single
    Property GroupOpaqueness As Single
    Property ChartBookOpaqueness As Single
    Property DisplayWorldGrid As Boolean
    Property TextVisible As Boolean
    Property MouseInfoEnabled As Boolean
    Property NumBlinkSeconds As Integer

    ''' <summary>
    ''' Returns the plane colour through three ByRef bytes, each 0 to 255; PlaneSetColor takes the
    ''' same channels by value.
    ''' </summary>
    Sub PlaneGetColor(ByRef nR As Byte, ByRef nG As Byte, ByRef nB As Byte)

    Sub PlaneSetColor(ByVal nR As Byte, ByVal nG As Byte, ByVal nB As Byte)

    ''' <summary>
    ''' alColors is ByRef, so the implementation may replace or resize the caller's array.
    ''' </summary>
    Sub SetTranslateColors(ByRef alColors() As Integer)

End Interface
