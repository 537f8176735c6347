Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' The 3-D map's transform from analysis to geometry: the timeframe the map shows, and the
''' saturation that spreads body and roof colours around the middle of the colour bar. The
''' renderer it feeds is not rebuilt.
''' </summary>
Public Class CTransform
    ''' <summary>
    ''' Colour 128 is the middle of the 0 to 255 colour bar.
    ''' </summary>
    Private Const COLOR_MIDDLE As Int32 = 128
    Private Const DEFAULT_SATURATION As Int32 = 500
    Private Const INI_SECTION As String = "Transform"

    Private mnBodySaturation As Int32 = DEFAULT_SATURATION
    Private mnRoofSaturation As Int32 = DEFAULT_SATURATION

    Public Property Periodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily
    Public Property Compression As Short = 1

    ''' <summary>
    ''' The colours of rising, unchanged and falling symbols and of the highlight, in the stored
    ''' order that CUtility.ReverseColor turns into a System.Drawing colour.
    ''' </summary>
    Public Property ColorUp As Int32
    Public Property ColorMedian As Int32
    Public Property ColorDown As Int32
    Public Property ColorHighLight As Int32

    Public Sub GetSaturation(ByRef nBodySaturation As Int32, ByRef nRoofSaturation As Int32)
        nBodySaturation = mnBodySaturation
        nRoofSaturation = mnRoofSaturation
    End Sub

    Public Sub SetSaturation(ByVal nBodySaturation As Int32, ByVal nRoofSaturation As Int32)
        mnBodySaturation = nBodySaturation
        mnRoofSaturation = nRoofSaturation
    End Sub

    ''' <summary>
    ''' Moves a colour made at nPrevSaturation to the current body or roof saturation: its distance
    ''' from the middle scales by current / previous, within 0 to 255. Example: 148 made at 500 is
    ''' 168 at 1000.
    ''' </summary>
    Public Function AdjustSaturation(ByVal bBody As Boolean, ByVal nColor As Byte, ByVal nPrevSaturation As Int32) As Byte
        Dim nSaturation As Int32 = If(bBody, mnBodySaturation, mnRoofSaturation)
        If nPrevSaturation <= 0 Then Return nColor
        Return CByte(Math.Max(0, Math.Min(255, COLOR_MIDDLE + (CInt(nColor) - COLOR_MIDDLE) * nSaturation \ nPrevSaturation)))
    End Function

    ''' <summary>
    ''' The 256 colours of the colour bar: ColorDown at 0, ColorMedian at 128, ColorUp at 255. A
    ''' colour's distance from the middle scales by the body (bBody) or roof saturation over 500,
    ''' so a higher saturation reaches the full up or down colour nearer the middle.
    ''' </summary>
    Public Sub CalculateContinuousColorBar(ByVal bBody As Boolean, ByRef alColors() As Int32)
        Dim nSaturation As Int32 = If(bBody, mnBodySaturation, mnRoofSaturation)
        Dim fFraction As Double

        ReDim alColors(255)
        For nIndex As Int32 = 0 To 255
            fFraction = Math.Max(-1, Math.Min(1, (nIndex - COLOR_MIDDLE) / COLOR_MIDDLE * nSaturation / DEFAULT_SATURATION))
            alColors(nIndex) = BlendColor(ColorMedian, If(fFraction < 0, ColorDown, ColorUp), Math.Abs(fFraction))
        Next
    End Sub

    ''' <summary>
    ''' The side of a signal: 1 for a long one (a buy, reinforcing, counter-trend, latch or trend
    ''' long), -1 for a short one, 0 for none or an exit.
    ''' </summary>
    Public Shared Function SignalSide(ByVal nSignal As Int32) As Int32
        If (nSignal And (enuSignals.enuSignalsLong Or enuSignals.enuSignalsReinforcingLong Or enuSignals.enuSignalsCounterTrendLong Or enuSignals.enuSignalsLatchLong Or enuSignals.enuSignalsTrendLong)) <> 0 Then Return 1
        If (nSignal And (enuSignals.enuSignalsShort Or enuSignals.enuSignalsReinforcingShort Or enuSignals.enuSignalsCounterTrendShort Or enuSignals.enuSignalsLatchShort Or enuSignals.enuSignalsTrendShort)) <> 0 Then Return -1
        Return 0
    End Function

    ''' <summary>
    ''' The colour-bar index that colours a symbol by its signal: ColorUp's end (255) for a long
    ''' signal, ColorDown's (0) for a short one, the middle (ColorMedian) for none.
    ''' </summary>
    Public Function SignalColor(ByVal nSignal As Int32) As Byte
        Return CByte(Math.Min(255, COLOR_MIDDLE + SignalSide(nSignal) * COLOR_MIDDLE))
    End Function

    ''' <summary>
    ''' The colours, saturations and timeframe saved in the program's settings, or the defaults. A
    ''' minute timeframe needs real-time data (bAuthorizedRT); without it the map shows daily bars.
    ''' </summary>
    Public Sub LoadUserPreferences(ByVal bAuthorizedRT As Boolean)
        Dim oIni As VTUtility70.CIni = VTUtility70.goGlobals.goIni

        ColorUp = oIni.LoadData(INI_SECTION, "ColorUp", &HFF00FF00)
        ColorMedian = oIni.LoadData(INI_SECTION, "ColorMedian", &HFFC0C0C0)
        ColorDown = oIni.LoadData(INI_SECTION, "ColorDown", &HFF0000FF)
        ColorHighLight = oIni.LoadData(INI_SECTION, "ColorHighLight", &HFFFF0000)
        SetSaturation(oIni.LoadData(INI_SECTION, "BodySaturation", DEFAULT_SATURATION), oIni.LoadData(INI_SECTION, "RoofSaturation", DEFAULT_SATURATION))
        Periodicity = oIni.LoadData(INI_SECTION, "Periodicity", enuPeriodicity.enuPeriodDaily)
        Compression = oIni.LoadData(INI_SECTION, "Compression", 1S)
        If Not bAuthorizedRT AndAlso Periodicity < enuPeriodicity.enuPeriodDaily Then
            Periodicity = enuPeriodicity.enuPeriodDaily
            Compression = 1
        End If
    End Sub

    Public Sub SaveUserPreferences()
        Dim oIni As VTUtility70.CIni = VTUtility70.goGlobals.goIni

        oIni.SaveData(INI_SECTION, "ColorUp", ColorUp)
        oIni.SaveData(INI_SECTION, "ColorMedian", ColorMedian)
        oIni.SaveData(INI_SECTION, "ColorDown", ColorDown)
        oIni.SaveData(INI_SECTION, "ColorHighLight", ColorHighLight)
        oIni.SaveData(INI_SECTION, "BodySaturation", mnBodySaturation)
        oIni.SaveData(INI_SECTION, "RoofSaturation", mnRoofSaturation)
        oIni.SaveData(INI_SECTION, "Periodicity", Periodicity)
        oIni.SaveData(INI_SECTION, "Compression", Compression)
    End Sub

    ''' <summary>
    ''' Each byte of the colour fFraction (0 to 1) of the way from nFrom to nTo.
    ''' </summary>
    Private Shared Function BlendColor(ByVal nFrom As Int32, ByVal nTo As Int32, ByVal fFraction As Double) As Int32
        Dim nColor As Int32
        Dim nFromByte As Int32
        Dim nToByte As Int32

        For nShift As Int32 = 0 To 24 Step 8
            nFromByte = (nFrom >> nShift) And &HFF
            nToByte = (nTo >> nShift) And &HFF
            nColor = nColor Or (CInt(nFromByte + (nToByte - nFromByte) * fFraction) << nShift)
        Next
        Return nColor
    End Function
End Class
