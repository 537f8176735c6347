Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <summary>
''' Stand-in for the 3-D market map's user interface (VTProcess70.goUserInterface): the Direct3D
''' renderer behind it is not rebuilt. It holds the map's display settings that Edit > Map
''' Options edits and keeps them in the program's settings (INI table, section "User
''' Interface"); there is nothing to render.
''' </summary>
Public Class CUserInterface
    Implements IVTUserInterface

    ''' <summary>
    ''' LoadUserPreferences and SaveUserPreferences both read and write every key under this one
    ''' section. If it is renamed, settings saved under the old name are not found, so each one
    ''' falls back to its default.
    ''' </summary>
    Private Const INI_SECTION As String = "User Interface"

    ''' <summary>
    ''' The plane colour is kept as three separate bytes. PlaneSetColor is the only method that
    ''' writes them and PlaneGetColor reads them back. Being Byte fields, they start at 0 until
    ''' LoadUserPreferences runs.
    ''' </summary>
    Private mnPlaneR As Byte
    Private mnPlaneG As Byte
    Private mnPlaneB As Byte
    ''' <summary>
    ''' This is Nothing until SetTranslateColors is first called, and it is not written to the INI
    ''' table.
    ''' </summary>
    Private malTranslateColors() As Integer

    ''' <summary>
    ''' DisplayDebugColors is neither loaded nor saved, so it starts False on each run and any
    ''' change to it is not kept.
    ''' </summary>
    Public Property DisplayDebugColors As Boolean Implements IVTUserInterface.DisplayDebugColors
    Public Property AutoSortPlateCylinders As Boolean Implements IVTUserInterface.AutoSortPlateCylinders
    Public Property DisplayTooltips As Boolean Implements IVTUserInterface.DisplayTooltips
    Public Property DisplayExitSignals As Boolean Implements IVTUserInterface.DisplayExitSignals
    Public Property DisplayInTradeSignals As Boolean Implements IVTUserInterface.DisplayInTradeSignals
    Public Property DisplayNewSignals As Boolean Implements IVTUserInterface.DisplayNewSignals
    Public Property DisplayReinforcedSignals As Boolean Implements IVTUserInterface.DisplayReinforcedSignals
    Public Property D3DAmbientLight As Integer Implements IVTUserInterface.D3DAmbientLight
    Public Property TextColor As Integer Implements IVTUserInterface.TextColor
    ''' <summary>
    ''' These opaqueness values load with the defaults 0.45, 0.8 and 0.2. Nothing in this class
    ''' limits the values that can be set.
    ''' </summary>
    Public Property Opaqueness As Single Implements IVTUserInterface.Opaqueness
    Public Property PlaneOpaqueness As Single Implements IVTUserInterface.PlaneOpaqueness
    Public Property GroupOpaqueness As Single Implements IVTUserInterface.GroupOpaqueness
    Public Property DisplayWorldGrid As Boolean Implements IVTUserInterface.DisplayWorldGrid
    Public Property TextVisible As Boolean Implements IVTUserInterface.TextVisible
    Public Property MouseInfoEnabled As Boolean Implements IVTUserInterface.MouseInfoEnabled
    Public Property NumBlinkSeconds As Integer Implements IVTUserInterface.NumBlinkSeconds

    ''' <summary>
    ''' The controls of the map are the chart books, so their opaqueness is the one Opaqueness sets.
    ''' </summary>
    Public Property ChartBookOpaqueness As Single Implements IVTUserInterface.ChartBookOpaqueness
        Get
            ' Both accessors go through Opaqueness, so the two properties always hold the same
            ' value and only the "Opaqueness" key is saved. For example, setting
            ' ChartBookOpaqueness to 0.6 makes Opaqueness 0.6, and the next save writes 0.6 under
            ' "Opaqueness".
            Return Opaqueness
        End Get
        Set(ByVal Value As Single)
            Opaqueness = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no pattern-power control on this map.
    ''' </summary>
    Public ReadOnly Property PatternPower As enuPatternPower Implements IVTUserInterface.PatternPower
        Get
            ' This returns Off whatever the saved settings are, and no key is kept for it.
            Return enuPatternPower.enuPatternPowerOff
        End Get
    End Property

    ''' <summary>
    ''' The saved settings, or the defaults where none are saved.
    ''' </summary>
    Public Sub LoadUserPreferences() Implements IVTUserInterface.LoadUserPreferences
        ' goGlobals.goIni must already be set before this is called.
        Dim oIni As CIni = goGlobals.goIni

        ' Each third argument is the value used when the key is absent. With Option Strict Off,
        ' the value returned is converted to the property's type when it is assigned.
        AutoSortPlateCylinders = oIni.LoadData(INI_SECTION, "AutoSortPlateCylinders", True)
        DisplayTooltips = oIni.LoadData(INI_SECTION, "DisplayTooltips", True)
        DisplayExitSignals = oIni.LoadData(INI_SECTION, "DisplayExitSignals", False)
        DisplayInTradeSignals = oIni.LoadData(INI_SECTION, "DisplayInTradeSignals", False)
        DisplayNewSignals = oIni.LoadData(INI_SECTION, "DisplayNewSignals", True)
        DisplayReinforcedSignals = oIni.LoadData(INI_SECTION, "DisplayReinforcedSignals", False)
        ' RGB puts red in the low byte, so (64, 64, 64) gives 64 + 64×256 + 64×65536 = 4210752
        ' (&H404040).
        D3DAmbientLight = oIni.LoadData(INI_SECTION, "D3DAmbientLight", RGB(64, 64, 64))
        ' This hex literal is an Integer with its high bit set, so the stored default is negative.
        ' That fits TextColor's Integer type.
        TextColor = oIni.LoadData(INI_SECTION, "TextColor", &HFF800000)
        Opaqueness = oIni.LoadData(INI_SECTION, "Opaqueness", 0.45F)
        PlaneOpaqueness = oIni.LoadData(INI_SECTION, "PlaneOpaqueness", 0.8F)
        GroupOpaqueness = oIni.LoadData(INI_SECTION, "GroupOpaqueness", 0.2F)
        DisplayWorldGrid = oIni.LoadData(INI_SECTION, "DisplayWorldGrid", True)
        TextVisible = oIni.LoadData(INI_SECTION, "TextVisible", False)
        MouseInfoEnabled = oIni.LoadData(INI_SECTION, "MouseInfoEnabled", True)
        NumBlinkSeconds = oIni.LoadData(INI_SECTION, "NumBlinkSeconds", 60)
        ' The three LoadData calls are evaluated first, then PlaneSetColor stores the results.
        ' When no keys are saved, the CByte(255) defaults give 255, 255, 255.
        PlaneSetColor(oIni.LoadData(INI_SECTION, "PlaneR", CByte(255)), oIni.LoadData(INI_SECTION, "PlaneG", CByte(255)), oIni.LoadData(INI_SECTION, "PlaneB", CByte(255)))
    End Sub

    ''' <summary>
    ''' This writes the same keys that LoadUserPreferences reads. A save followed by a load
    ''' therefore brings back every value except DisplayDebugColors and the translate colours.
    ''' </summary>
    Public Sub SaveUserPreferences() Implements IVTUserInterface.SaveUserPreferences
        Dim oIni As CIni = goGlobals.goIni

        oIni.SaveData(INI_SECTION, "AutoSortPlateCylinders", AutoSortPlateCylinders)
        oIni.SaveData(INI_SECTION, "DisplayTooltips", DisplayTooltips)
        oIni.SaveData(INI_SECTION, "DisplayExitSignals", DisplayExitSignals)
        oIni.SaveData(INI_SECTION, "DisplayInTradeSignals", DisplayInTradeSignals)
        oIni.SaveData(INI_SECTION, "DisplayNewSignals", DisplayNewSignals)
        oIni.SaveData(INI_SECTION, "DisplayReinforcedSignals", DisplayReinforcedSignals)
        oIni.SaveData(INI_SECTION, "D3DAmbientLight", D3DAmbientLight)
        oIni.SaveData(INI_SECTION, "TextColor", TextColor)
        oIni.SaveData(INI_SECTION, "Opaqueness", Opaqueness)
        oIni.SaveData(INI_SECTION, "PlaneOpaqueness", PlaneOpaqueness)
        oIni.SaveData(INI_SECTION, "GroupOpaqueness", GroupOpaqueness)
        oIni.SaveData(INI_SECTION, "DisplayWorldGrid", DisplayWorldGrid)
        oIni.SaveData(INI_SECTION, "TextVisible", TextVisible)
        oIni.SaveData(INI_SECTION, "MouseInfoEnabled", MouseInfoEnabled)
        oIni.SaveData(INI_SECTION, "NumBlinkSeconds", NumBlinkSeconds)
        ' The plane bytes are written straight from the fields, giving the same values
        ' PlaneGetColor would return.
        oIni.SaveData(INI_SECTION, "PlaneR", mnPlaneR)
        oIni.SaveData(INI_SECTION, "PlaneG", mnPlaneG)
        oIni.SaveData(INI_SECTION, "PlaneB", mnPlaneB)
    End Sub

    ''' <summary>
    ''' The caller's three variables are overwritten through ByRef.
    ''' </summary>
    Public Sub PlaneGetColor(ByRef nR As Byte, ByRef nG As Byte, ByRef nB As Byte) Implements IVTUserInterface.PlaneGetColor
        nR = mnPlaneR
        nG = mnPlaneG
        nB = mnPlaneB
    End Sub

    Public Sub PlaneSetColor(ByVal nR As Byte, ByVal nG As Byte, ByVal nB As Byte) Implements IVTUserInterface.PlaneSetColor
        mnPlaneR = nR
        mnPlaneG = nG
        mnPlaneB = nB
    End Sub

    ''' <summary>
    ''' The colour bar the map's symbols are coloured from.
    ''' </summary>
    Public Sub SetTranslateColors(ByRef alColors() As Integer) Implements IVTUserInterface.SetTranslateColors
        ' Array assignment copies the reference, not the elements. Later changes the caller makes
        ' to those elements show up here. The caller's own variable is left unchanged because
        ' alColors is never reassigned.
        malTranslateColors = alColors
    End Sub

    ''' <summary>
    ''' The renderer is not rebuilt: nothing is drawn.
    ''' </summary>
    Public Function Render() As Integer Implements IVTUserInterface.Render
        ' This returns 0 on every call and has no side effects.
        Return 0
    End Function

    ''' <summary>
    ''' The body is empty, so either value of bCreateControls has no effect.
    ''' </summary>
    Public Sub InitializeTransformUI(ByVal bCreateControls As Boolean) Implements IVTUserInterface.InitializeTransformUI
    End Sub

    ''' <summary>
    ''' The body is empty; sKey is not read and no setting changes.
    ''' </summary>
    Public Sub LoadClockSettings(ByVal sKey As String) Implements IVTUserInterface.LoadClockSettings
    End Sub

End Class
