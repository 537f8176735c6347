Option Strict Off
Option Explicit On

''' <summary>
''' The plotter that draws an indicator or measurement in its own chart zone (PlotArea), made by
''' the chart's graph manager and given to it through Initialize; it draws onto the manager's
''' picture. Its drawing members are those of CSystemPlotBase, which it also is.
''' </summary>
Public Class CSystemPlotExBase
    Inherits CSystemPlotBase
    Implements IOTSystemPlotEx

    ''' <summary>
    ''' Set only by Initialize and cleared by Terminate(False). AddGraph forwards graphs to it only
    ''' while it is set, so after a full Terminate new graphs are recorded in mcolGraphs alone.
    ''' </summary>
    Private moManager As IOTGraphManager
    ''' <summary>
    ''' Unlike the other Initialize values, the data can be swapped later through DP without
    ''' touching the manager, the picture or the graphs; Terminate(False) sets it to Nothing.
    ''' </summary>
    Private moDP As IOTDP
    ''' <summary>
    ''' Periodicity and compression are written only by Initialize and exposed unchanged through the
    ''' read-only Periodicity and Compression properties; a second Initialize is the only way to
    ''' change them.
    ''' </summary>
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' Written only by Initialize and read back through the read-only Caption property.
    ''' </summary>
    Private msCaption As String
    ''' <summary>
    ''' Written only by Initialize and read back through the read-only PlotType property.
    ''' </summary>
    Private mnPlotType As enuPlotType
    ''' <summary>
    ''' Backs both PlotArea and the overridden FullZone, so setting PlotArea after Initialize also
    ''' changes the zone that FullZone returns to the base class.
    ''' </summary>
    Private mnPlotArea As enuPCDChartZone
    ''' <summary>
    ''' Held for callers through GetChild and SetChild; this class never reads it, and only
    ''' Terminate(False) drops it besides SetChild(Nothing).
    ''' </summary>
    Private moChild As Object
    ''' <summary>
    ''' Stored and returned only; nothing in this class reads the ProgID.
    ''' </summary>
    Private msProgID As String
    Private msName As String
    ''' <summary>
    ''' Held for callers through Selected; nothing in this class reads it.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' Graphs in the order AddGraph received them, indexed from 0 by GetGraph. ReadOnly fixes the
    ''' list object, not its contents, and Terminate clears it in both modes. Nothing stops
    ''' duplicates: adding the same graph twice makes NumGraphs count it twice.
    ''' </summary>
    Private ReadOnly mcolGraphs As New Generic.List(Of IOTGraph)

    ''' <summary>
    ''' Every argument overwrites its field, so a second call replaces the whole setup. The picture
    ''' is taken from the manager only when a manager is given; with Nothing, Picture keeps whatever
    ''' it held before.
    ''' </summary>
    Public Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotarea As enuPCDChartZone) Implements IOTSystemPlotEx.Initialize
        moManager = oManager
        moDP = oDP
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        msCaption = sCaption
        mnPlotType = nPlotType
        mnPlotArea = nPlotarea
        If Not oManager Is Nothing Then Picture = oManager.OTPicture
    End Sub

    ''' <summary>
    ''' The one Initialize value with a public setter.
    ''' </summary>
    Public Property DP() As IOTDP Implements IOTSystemPlotEx.DP
        Get
            Return moDP
        End Get
        Set(ByVal Value As IOTDP)
            moDP = Value
        End Set
    End Property

    ''' <summary>
    ''' Drops the graphs and what was plotted; unless bGraphsOnly, also lets go of the manager, its
    ''' picture, the data and the child.
    ''' </summary>
    Public Sub Terminate(ByVal bGraphsOnly As Boolean) Implements IOTSystemPlotEx.Terminate
        ' Only the local list and the base class's PlotItems are cleared; this method makes no
        ' call to the manager, so graphs already handed to moManager.AddGraph are not taken off it
        ' here.
        mcolGraphs.Clear()
        PlotItems.Clear()
        ' With bGraphsOnly the manager, picture, data and child stay, so graphs added afterwards
        ' still reach the same manager without a new Initialize.
        If bGraphsOnly Then Exit Sub
        ' After this point AddGraph no longer forwards to a manager, and Palette returns 0 because
        ' Picture is Nothing.
        moManager = Nothing
        Picture = Nothing
        moDP = Nothing
        moChild = Nothing
    End Sub

    Public ReadOnly Property GraphManager() As IOTGraphManager Implements IOTSystemPlotEx.GraphManager
        Get
            Return moManager
        End Get
    End Property

    Public ReadOnly Property Periodicity() As enuPeriodicity Implements IOTSystemPlotEx.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short Implements IOTSystemPlotEx.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Public Function GetChild() As Object Implements IOTSystemPlotEx.GetChild
        Return moChild
    End Function

    Public Sub SetChild(ByVal oVal As Object) Implements IOTSystemPlotEx.SetChild
        moChild = oVal
    End Sub

    Public Property ProgID() As String Implements IOTSystemPlotEx.ProgID
        Get
            Return msProgID
        End Get
        Set(ByVal Value As String)
            msProgID = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing the zone here does not move graphs already passed to the manager; they keep the
    ''' zone given to AddGraph.
    ''' </summary>
    Public Property PlotArea() As enuPCDChartZone Implements IOTSystemPlotEx.PlotArea
        Get
            Return mnPlotArea
        End Get
        Set(ByVal Value As enuPCDChartZone)
            mnPlotArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base class's zone with this plot's own PlotArea, so it follows every
    ''' Initialize and every set of PlotArea.
    ''' </summary>
    Protected Overrides ReadOnly Property FullZone() As enuPCDChartZone
        Get
            Return mnPlotArea
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes mbDisablePlotting, which is declared in CSystemPlotBase, not in this class.
    ''' </summary>
    Public Property DisablePlotting() As Boolean Implements IOTSystemPlotEx.DisablePlotting
        Get
            Return mbDisablePlotting
        End Get
        Set(ByVal Value As Boolean)
            mbDisablePlotting = Value
        End Set
    End Property

    Public Property Selected() As Boolean Implements IOTSystemPlotEx.Selected
        Get
            Return mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' The color of the picture's palette entry; 0 when no picture is attached.
    ''' </summary>
    Default Public ReadOnly Property Palette(ByVal nPalletIndex As enuPCDPalette) As Integer Implements IOTSystemPlotEx.Palette
        Get
            ' Example: after Terminate(False), every palette index returns 0 instead of reaching
            ' into a missing picture.
            If Picture Is Nothing Then Return 0
            Return Picture.Palette(nPalletIndex)
        End Get
    End Property

    ''' <summary>
    ''' Keeps the signals; the chart draws them from the signals object.
    ''' </summary>
    Public Sub PlotPriceSignals(ByVal oSignals As IOTSignals) Implements IOTSystemPlotEx.PlotPriceSignals
        ' Coordinates are two empty arrays, color and width are 0 and the style is solid; the
        ' stored item is identified by its name and the price zone, with the signals object as its
        ' last argument.
        Keep("PlotPriceSignals", enuPCDChartZone.enuChartZonePricePlot, New Single() {}, New Single() {}, 0, enuLineStyle.enuLineStyleSolid, 0, Nothing, oSignals)
    End Sub

    ''' <summary>
    ''' Keeps the circle's center; its radius is not kept.
    ''' </summary>
    Public Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEllipse
        ' The Integer bar nX1 is widened to Single and stored as the only X value, with fY1 as the
        ' only Y value; the line color, style and width pass through unchanged.
        Keep("PlotPriceEllipse", enuPCDChartZone.enuChartZonePricePlot, New Single() {nX1}, New Single() {fY1}, nLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' Keeps the arrow's point; its direction is not kept.
    ''' </summary>
    Public Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer) Implements IOTSystemPlotEx.PlotPriceArrow
        ' nX1 and fY1 are stored the same way as for the ellipse; nFillColor takes the color slot,
        ' and the style is fixed to solid with width 0.
        Keep("PlotPriceArrow", enuPCDChartZone.enuChartZonePricePlot, New Single() {nX1}, New Single() {fY1}, nFillColor, enuLineStyle.enuLineStyleSolid, 0)
    End Sub

    Public ReadOnly Property PlotType() As enuPlotType Implements IOTSystemPlotEx.PlotType
        Get
            Return mnPlotType
        End Get
    End Property

    Public Property Name() As String Implements IOTSystemPlotEx.Name
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public ReadOnly Property Caption() As String Implements IOTSystemPlotEx.Caption
        Get
            Return msCaption
        End Get
    End Property

    ''' <summary>
    ''' What this plot draws takes no mouse input, so it handles none.
    ''' </summary>
    Public Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTSystemPlotEx.MouseHandled
        Return False
    End Function

    Public Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean Implements IOTSystemPlotEx.ContainsGraph
        ' List.Contains compares with the graph's Equals, which is reference identity unless the
        ' graph type overrides it; only graphs added since the last Terminate can match.
        Return mcolGraphs.Contains(oFindGraph)
    End Function

    ''' <summary>
    ''' Adds the graph to the plot and to the manager's chart, in zone nZone.
    ''' </summary>
    Public Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone) Implements IOTSystemPlotEx.AddGraph
        ' The graph is recorded before and regardless of the manager check, so NumGraphs and
        ' ContainsGraph count it even when there is no manager.
        mcolGraphs.Add(oGraphToAdd)
        If Not moManager Is Nothing Then moManager.AddGraph(oGraphToAdd, nZone)
    End Sub

    Public Function NumGraphs() As Integer Implements IOTSystemPlotEx.NumGraphs
        Return mcolGraphs.Count
    End Function

    Public Function GetGraph(ByVal lIndex As Integer) As IOTGraph Implements IOTSystemPlotEx.GetGraph
        ' lIndex is zero-based; outside 0 to NumGraphs - 1 the List indexer throws
        ' ArgumentOutOfRangeException, which is not caught here.
        Return mcolGraphs(lIndex)
    End Function

    ''' <summary>
    ''' This and every private IOTSystemPlotEx_ method below expose an interface member by calling
    ''' the CSystemPlotBase method of the same name with the same arguments in the same order,
    ''' adding nothing of their own.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLine
        PlotPriceLine(lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceIndicator
        PlotPriceIndicator(lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPricePolyLine
        PlotPricePolyLine(anRecords, afValues, nNumValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    ''' <summary>
    ''' Full text overload: size, color, font and format are passed on as given.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotPriceText
        PlotPriceText(lRecord, fValue, sText, fWidth, fHeight, oColor, ofont, nFormat)
    End Sub

    ''' <summary>
    ''' Short overload: only the record, value and text go on, and the base method's three-argument
    ''' form picks the rest.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotPriceText
        PlotPriceText(lRecord, fValue, sText)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short) Implements IOTSystemPlotEx.PlotPriceMultiPolyLine
        PlotPriceMultiPolyLine(afX, afY, anBox, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceVerticalMarker
        PlotPriceVerticalMarker(lRecords, fHigh, fLow, lLineColor, nLineStyle, lLineWidth)
    End Sub

    ''' <summary>
    ''' Like PlotPriceLine, but with a bar position for each end, passed on with the others.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLineEx
        PlotPriceLineEx(lStartRecord, fStartValue, nStartBarPos, lEndRecord, fEndValue, nEndBarPos, lLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' Volume members mirror the price ones above, one forwarder each.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotVolumeSignals(ByVal oSignal As IOTSignals) Implements IOTSystemPlotEx.PlotVolumeSignals
        PlotVolumeSignals(oSignal)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeLine
        PlotVolumeLine(lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeIndicator
        PlotVolumeIndicator(lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumePolyLine
        PlotVolumePolyLine(anRecords, afValues, nNumValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotVolumeText
        PlotVolumeText(lRecord, fValue, sText, fWidth, fHeight, oColor, ofont, nFormat)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotVolumeText
        PlotVolumeText(lRecord, fValue, sText)
    End Sub

    ''' <summary>
    ''' The Full members also carry the afScaleMinValue and afScaleMaxValue arrays, passed on
    ''' untouched.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullSignals
        PlotFullSignals(oSignal, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullLine
        PlotFullLine(lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle, lLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullIndicator
        PlotFullIndicator(lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, nLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullPolyLine
        PlotFullPolyLine(anRecords, afValues, nNumValues, lLineColor, nLineStyle, lLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotFullText
        PlotFullText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue, fWidth, fHeight, oColor, ofont, nFormat)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullText
        PlotFullText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullHistogram
        PlotFullHistogram(lStartRecord, lEndRecord, fLevel, afValues, lLineColor, nLineStyle, nLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' Takes nothing but the scale arrays and hands both on.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullScaleAuto
        PlotFullScaleAuto(afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' nNumTicks, the tick values and texts, bDefaultLabels and the scale color all go to the base
    ''' method as given.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer) Implements IOTSystemPlotEx.PlotFullScaleCustom
        PlotFullScaleCustom(nNumTicks, afValues, asText, afScaleMinValue, afScaleMaxValue, bDefaultLabels, lScaleColor)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullMultiPolyLine
        PlotFullMultiPolyLine(afX, afY, anBox, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' Last forwarder: the rectangle spans lStartRec to lEndRec between fHighValue and fLowValue,
    ''' passed on with its color, style and width.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEngulfRect
        PlotPriceEngulfRect(lStartRec, lEndRec, fHighValue, fLowValue, lLineColor, nLineStyle, nLineWidth)
    End Sub

End Class
