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

    Private mnBodySaturation As Int32 = 500
    Private mnRoofSaturation As Int32 = 500

    Public Property Periodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily
    Public Property Compression As Short = 1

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
End Class
