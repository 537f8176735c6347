Option Strict Off
Option Explicit On

''' <summary>
''' Base of the plotters that draw an indicator or measurement in its own chart zone.
''' </summary>
Public MustInherit Class CSystemPlotExBase
    Implements IOTSystemPlotEx

    Public MustOverride Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotarea As enuPCDChartZone) Implements IOTSystemPlotEx.Initialize
    Public MustOverride Property DP() As IOTDP Implements IOTSystemPlotEx.DP
    Public MustOverride Sub Terminate(ByVal bGraphsOnly As Boolean) Implements IOTSystemPlotEx.Terminate
    Public MustOverride ReadOnly Property GraphManager() As IOTGraphManager Implements IOTSystemPlotEx.GraphManager
    Public MustOverride ReadOnly Property Periodicity() As enuPeriodicity Implements IOTSystemPlotEx.Periodicity
    Public MustOverride ReadOnly Property Compression() As Short Implements IOTSystemPlotEx.Compression
    Public MustOverride Function GetChild() As Object Implements IOTSystemPlotEx.GetChild
    Public MustOverride Sub SetChild(ByVal oVal As Object) Implements IOTSystemPlotEx.SetChild
    Public MustOverride Property ProgID() As String Implements IOTSystemPlotEx.ProgID
    Public MustOverride Property PlotArea() As enuPCDChartZone Implements IOTSystemPlotEx.PlotArea
    Public MustOverride Property DisablePlotting() As Boolean Implements IOTSystemPlotEx.DisablePlotting
    Public MustOverride Property Selected() As Boolean Implements IOTSystemPlotEx.Selected
    Default Public MustOverride ReadOnly Property Palette(ByVal nPalletIndex As enuPCDPalette) As Integer Implements IOTSystemPlotEx.Palette
    Public MustOverride Sub PlotPriceSignals(ByVal oSignals As IOTSignals) Implements IOTSystemPlotEx.PlotPriceSignals
    Public MustOverride Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLine
    Public MustOverride Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceIndicator
    Public MustOverride Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPricePolyLine
    Public MustOverride Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotPriceText
    Public MustOverride Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotPriceText
    Public MustOverride Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short) Implements IOTSystemPlotEx.PlotPriceMultiPolyLine
    Public MustOverride Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceVerticalMarker
    Public MustOverride Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEllipse
    Public MustOverride Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer) Implements IOTSystemPlotEx.PlotPriceArrow
    Public MustOverride Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLineEx
    Public MustOverride Sub PlotVolumeSignals(ByVal oSignal As IOTSignals) Implements IOTSystemPlotEx.PlotVolumeSignals
    Public MustOverride Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeLine
    Public MustOverride Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeIndicator
    Public MustOverride Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumePolyLine
    Public MustOverride Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotVolumeText
    Public MustOverride Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotVolumeText
    Public MustOverride Sub PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullSignals
    Public MustOverride Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullLine
    Public MustOverride Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullIndicator
    Public MustOverride Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullPolyLine
    Public MustOverride Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotFullText
    Public MustOverride Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullText
    Public MustOverride Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullHistogram
    Public MustOverride Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullScaleAuto
    Public MustOverride Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer) Implements IOTSystemPlotEx.PlotFullScaleCustom
    Public MustOverride Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullMultiPolyLine
    Public MustOverride Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEngulfRect
    Public MustOverride ReadOnly Property PlotType() As enuPlotType Implements IOTSystemPlotEx.PlotType
    Public MustOverride Property Name() As String Implements IOTSystemPlotEx.Name
    Public MustOverride ReadOnly Property Caption() As String Implements IOTSystemPlotEx.Caption
    Public MustOverride Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTSystemPlotEx.MouseHandled
    Public MustOverride Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean Implements IOTSystemPlotEx.ContainsGraph
    Public MustOverride Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone) Implements IOTSystemPlotEx.AddGraph
    Public MustOverride Function NumGraphs() As Integer Implements IOTSystemPlotEx.NumGraphs
    Public MustOverride Function GetGraph(ByVal lIndex As Integer) As IOTGraph Implements IOTSystemPlotEx.GetGraph

End Class
