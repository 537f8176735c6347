Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports VTBase70

''' <summary>
''' A chart's look and plots: its colors, the font of the trade plans' chevrons and the plots
''' (indicators and systems) it draws. Templates are kept by the template manager
''' (goChartTemplateMgr); a chart whose template is changed works on a custom copy.
''' Colors are ARGB Integers (Color.ToArgb).
''' </summary>
<ComClass(CChartTemplateClassID, CChartTemplateInterfaceID, CChartTemplateEventID)> _
Public Class CChartTemplate
    Implements INSDisplaySettings

    ''' <summary>
    ''' Raised by Refresh: the charts of the template draw it again.
    ''' </summary>
    Public Event Changed()

    Private mcolPlots As New Generic.List(Of CPlotTemplate)

    Public Property Name() As String = "Default"
    <Browsable(False)> Public Property Category() As CChartTemplateMgr.enuTemplateCategory = CChartTemplateMgr.enuTemplateCategory.enuChart
    ''' <summary>
    ''' A chart's own copy of a template, which is not kept.
    ''' </summary>
    <Browsable(False)> Public Property Custom() As Boolean

    Public Property ColorBackground() As Integer = &HFFFFFFFF
    Public Property ColorText() As Integer = &HFF000000
    Public Property ColorBarUp() As Integer = &HFF008000
    Public Property ColorBarDown() As Integer = &HFFC00000
    Public Property ColorVolume() As Integer = &HFF808080
    Public Property ColorFrame() As Integer = &HFFA0A0A0
    Public Property ColorRTStatsBackground() As Integer = &HFFE0E0E0
    Public Property ColorOptionCurveGain() As Integer = &HFF008000
    Public Property ColorOptionCurveBreakeven() As Integer = &HFF808080
    Public Property ColorOptionCurveLoss() As Integer = &HFFC00000
    ''' <summary>
    ''' Nothing draws the chevrons in the picture's font.
    ''' </summary>
    <Browsable(False)> Public Property ChevronFont() As stdole.Font

    ''' <summary>
    ''' Fills oPlots with copies of the template's plots.
    ''' </summary>
    Public Sub GetPlots(ByVal oPlots As CPlotTemplateCollectionCore)
        oPlots.Clear()
        For Each oPlot As CPlotTemplate In mcolPlots
            oPlots.Add(oPlot.Clone)
        Next
    End Sub

    Public Sub SetPlots(ByVal oPlots As CPlotTemplateCollectionCore)
        mcolPlots.Clear()
        For j As Integer = 0 To oPlots.Count - 1
            mcolPlots.Add(oPlots(j).Clone)
        Next j
    End Sub

    Public Sub AddPlot(ByVal oPlot As CPlotTemplate)
        mcolPlots.Add(oPlot)
    End Sub

    Public Sub Refresh()
        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' The line settings of the plots drawn on the template's charts (a trade plan's stops and
    ''' markers). The template keeps no settings of its own for them, so each gives the caller's
    ''' default.
    ''' </summary>
    Public Function GetDisplaySettings() As INSDisplaySettings
        Return Me
    End Function

    Private Function INSDisplaySettings_LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short Implements INSDisplaySettings.LineWidth
        Return nDefaultLineWidth
    End Function

    Private Function INSDisplaySettings_LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer Implements INSDisplaySettings.LineColor
        Return lDefaultColor
    End Function

    Private Function INSDisplaySettings_LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle Implements INSDisplaySettings.LineStyle
        Return nDefaultLineStyle
    End Function

    ''' <summary>
    ''' A copy with copies of the plots, which raises its own Changed.
    ''' </summary>
    Public Function Clone() As CChartTemplate
        Dim oCopy As CChartTemplate = CType(MemberwiseClone(), CChartTemplate)

        oCopy.ChangedEvent = Nothing
        oCopy.mcolPlots = New Generic.List(Of CPlotTemplate)
        For Each oPlot As CPlotTemplate In mcolPlots
            oCopy.mcolPlots.Add(oPlot.Clone)
        Next
        Return oCopy
    End Function

End Class
