Option Strict Off
Option Explicit On

''' <summary>
''' The plotter that draws a trading system's lines, texts and signals on a chart. It keeps, in
''' PlotItems, each thing it was asked to plot, and draws it onto the chart's Picture when one is
''' attached: X is the record, Y the value. Price members draw in the price zone, Volume members
''' in the volume zone, Full members in the plot's own zone (FullZone).
''' </summary>
Public Class CSystemPlotBase
    Implements IOTSystemPlot

    ''' <summary>
    ''' One thing a plot was asked to draw: the member asked (e.g. "PlotPriceLine"), its chart zone,
    ''' its points, its line settings, and its text (the labels of a custom scale, tab-separated) or
    ''' signals.
    ''' </summary>
    Public Structure TypePlotItem
        ''' <summary>
        ''' The name of the member that was called, as passed to Keep; both overloads of a text
        ''' member store the same name, and PlotPriceLine and PlotPriceLineEx items differ only by
        ''' it.
        ''' </summary>
        Public sMember As String
        ''' <summary>
        ''' The price or volume zone, or, for Full members, whatever FullZone returned at the time
        ''' of the call.
        ''' </summary>
        Public nZone As enuPCDChartZone
        ''' <summary>
        ''' Record numbers as Single; empty for signal and scale items, which Keep therefore never
        ''' draws.
        ''' </summary>
        Public afX() As Single
        ''' <summary>
        ''' Values paired with afX point by point; for PlotFullScaleAuto it holds just the lowest
        ''' and highest scale values, for PlotFullScaleCustom the tick values, while afX stays
        ''' empty.
        ''' </summary>
        Public afY() As Single
        ''' <summary>
        ''' For PlotFullScaleCustom this holds the scale color; texts and signals store 0.
        ''' </summary>
        Public nLineColor As Integer
        Public nLineStyle As enuLineStyle
        ''' <summary>
        ''' 0 for texts, signals and scale items.
        ''' </summary>
        Public nLineWidth As Short
        ''' <summary>
        ''' Nothing for lines; set for texts and custom scale labels, and Keep does not draw an item
        ''' whose text is set.
        ''' </summary>
        Public sText As String
        ''' <summary>
        ''' Set only by PlotVolumeSignals and PlotFullSignals.
        ''' </summary>
        Public oSignals As IOTSignals
    End Structure

    ''' <summary>
    ''' Nothing means items are only kept; Drawing checks it on each call, so attaching or detaching
    ''' it between calls changes which later calls draw.
    ''' </summary>
    Private moPicture As IOTPicture
    ''' <summary>
    ''' The list is created once and never replaced; PlotItems hands out this same list, and nothing
    ''' in the class removes items, so it grows with every call until a caller clears it.
    ''' </summary>
    Private ReadOnly mcolPlotItems As New Generic.List(Of TypePlotItem)
    ''' <summary>
    ''' Not set in this class; when a subclass sets it, items are still kept but Drawing returns
    ''' False, so nothing reaches the picture.
    ''' </summary>
    Protected mbDisablePlotting As Boolean

    ''' <summary>
    ''' The chart's drawing surface, or Nothing when the plot only keeps what it is asked to plot.
    ''' </summary>
    Public Property Picture() As IOTPicture
        Get
            Return moPicture
        End Get
        Set(ByVal Value As IOTPicture)
            ' Attaching a picture does not replay items already kept; only calls made afterwards
            ' draw.
            moPicture = Value
        End Set
    End Property

    ''' <summary>
    ''' What the plot was asked to plot, in the order asked.
    ''' </summary>
    Public ReadOnly Property PlotItems() As Generic.List(Of TypePlotItem)
        Get
            ' Returns the live list, not a copy, so a caller's changes show up in the plot's own
            ' state.
            Return mcolPlotItems
        End Get
    End Property

    ''' <summary>
    ''' The zone of the Full members.
    ''' </summary>
    Protected Overridable ReadOnly Property FullZone() As enuPCDChartZone
        Get
            ' Read at each Full call, so a subclass that overrides it moves every Full item, kept
            ' and drawn, into its own zone.
            Return enuPCDChartZone.enuChartZoneSystemPlot
        End Get
    End Property

    Public Overridable Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlot.PlotPriceLine
        ' The integer records widen to Single X values, giving a two-point item that Keep draws as
        ' one segment.
        Keep("PlotPriceLine", enuPCDChartZone.enuChartZonePricePlot, New Single() {lStartRecord, lEndRecord}, New Single() {fStartValue, fEndValue}, lLineColor, nLineStyle, lLineWidth)
    End Sub

    ''' <summary>
    ''' As PlotPriceLine; the bar positions are not drawn.
    ''' </summary>
    Public Overridable Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceLineEx
        ' Kept under its own member name but with exactly the points PlotPriceLine would keep.
        Keep("PlotPriceLineEx", enuPCDChartZone.enuChartZonePricePlot, New Single() {lStartRecord, lEndRecord}, New Single() {fStartValue, fEndValue}, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Public Overridable Sub PlotPriceLineExEx(ByVal fStartRecord As Single, ByVal fStartValue As Single, ByVal fEndRecord As Single, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceLineExEx
        ' Records may be fractional here, e.g. 10.5, and pass through RecordX unchanged in the
        ' base.
        Keep("PlotPriceLineExEx", enuPCDChartZone.enuChartZonePricePlot, New Single() {fStartRecord, fEndRecord}, New Single() {fStartValue, fEndValue}, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Public Overridable Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlot.PlotPriceIndicator
        ' afValues is read by record number, not from 0, so it must hold at least lEndRecord + 1
        ' values.
        KeepIndicator("PlotPriceIndicator", enuPCDChartZone.enuChartZonePricePlot, lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Public Overridable Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlot.PlotPricePolyLine
        ' Only the first nNumValues entries of anRecords and afValues are read, and both must have
        ' at least that many.
        KeepPolyLine("PlotPricePolyLine", enuPCDChartZone.enuChartZonePricePlot, anRecords, afValues, nNumValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    ''' <summary>
    ''' Width, height, color, font and format go only to the picture's Text call; the kept item
    ''' holds just the record, value and text.
    ''' </summary>
    Public Overridable Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlot.PlotPriceText
        KeepText("PlotPriceText", enuPCDChartZone.enuChartZonePricePlot, lRecord, fValue, sText, fWidth, fHeight, oColor, ofont, nFormat)
    End Sub

    Public Overridable Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlot.PlotPriceText
        ' Without sizes, color or font the text is drawn with width and height 0, Nothing for both
        ' objects, and left-top format.
        KeepText("PlotPriceText", enuPCDChartZone.enuChartZonePricePlot, lRecord, fValue, sText, 0, 0, Nothing, Nothing, enuTextFormat.enuTextFormatLeftTop)
    End Sub

    ''' <summary>
    ''' Line i (0 to nNumLines - 1) joins the points afX(i, j), afY(i, j) for j from 0 to
    ''' anNumPoints(i) - 1, in the color, style and width of index anStyleIndex(i).
    ''' </summary>
    Public Overridable Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short) Implements IOTSystemPlot.PlotPriceMultiPolyLine
        ' Each of the nNumLines lines becomes its own kept item and is drawn on its own.
        KeepMultiPolyLine("PlotPriceMultiPolyLine", enuPCDChartZone.enuChartZonePricePlot, afX, afY, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth)
    End Sub

    Public Overridable Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlot.PlotPriceVerticalMarker
        ' Both points share the record, so the item is a vertical segment: record 50 with low 10
        ' and high 12 gives (50, 10) and (50, 12), drawn from low to high.
        Keep("PlotPriceVerticalMarker", enuPCDChartZone.enuChartZonePricePlot, New Single() {lRecords, lRecords}, New Single() {fLow, fHigh}, lLineColor, nLineStyle, lLineWidth)
    End Sub

    ''' <summary>
    ''' Keeps the signals; the chart draws them from the signals object.
    ''' </summary>
    Public Overridable Sub PlotVolumeSignals(ByVal oSignal As IOTSignals) Implements IOTSystemPlot.PlotVolumeSignals
        ' With no points the item is kept but Keep stops before drawing; the signal object travels
        ' in oSignals.
        Keep("PlotVolumeSignals", enuPCDChartZone.enuChartZoneVolumePlot, New Single() {}, New Single() {}, 0, enuLineStyle.enuLineStyleSolid, 0, Nothing, oSignal)
    End Sub

    Public Overridable Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlot.PlotVolumeLine
        ' As PlotPriceLine, but drawn in the volume zone's scale.
        Keep("PlotVolumeLine", enuPCDChartZone.enuChartZoneVolumePlot, New Single() {lStartRecord, lEndRecord}, New Single() {fStartValue, fEndValue}, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Public Overridable Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlot.PlotVolumeIndicator
        ' Reads afValues by record number, as PlotPriceIndicator does.
        KeepIndicator("PlotVolumeIndicator", enuPCDChartZone.enuChartZoneVolumePlot, lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Public Overridable Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlot.PlotVolumePolyLine
        KeepPolyLine("PlotVolumePolyLine", enuPCDChartZone.enuChartZoneVolumePlot, anRecords, afValues, nNumValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Public Overridable Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlot.PlotVolumeText
        ' As PlotPriceText, but drawn in the volume zone's scale.
        KeepText("PlotVolumeText", enuPCDChartZone.enuChartZoneVolumePlot, lRecord, fValue, sText, fWidth, fHeight, oColor, ofont, nFormat)
    End Sub

    Public Overridable Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlot.PlotVolumeText
        KeepText("PlotVolumeText", enuPCDChartZone.enuChartZoneVolumePlot, lRecord, fValue, sText, 0, 0, Nothing, Nothing, enuTextFormat.enuTextFormatLeftTop)
    End Sub

    ''' <summary>
    ''' Keeps the signals; the chart draws them from the signals object.
    ''' </summary>
    Public Overridable Sub PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullSignals
        ' FullZone is read here, and the item carries no points, so nothing is drawn.
        Keep("PlotFullSignals", FullZone, New Single() {}, New Single() {}, 0, enuLineStyle.enuLineStyleSolid, 0, Nothing, oSignal)
    End Sub

    Public Overridable Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullLine
        Keep("PlotFullLine", FullZone, New Single() {lStartRecord, lEndRecord}, New Single() {fStartValue, fEndValue}, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Public Overridable Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullIndicator
        ' afValues is again indexed by record number.
        KeepIndicator("PlotFullIndicator", FullZone, lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Public Overridable Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullPolyLine
        KeepPolyLine("PlotFullPolyLine", FullZone, anRecords, afValues, nNumValues, lLineColor, nLineStyle, lLineWidth)
    End Sub

    Public Overridable Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlot.PlotFullText
        KeepText("PlotFullText", FullZone, lRecord, fValue, sText, fWidth, fHeight, oColor, ofont, nFormat)
    End Sub

    Public Overridable Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullText
        ' Uses the same defaults as the short PlotPriceText.
        KeepText("PlotFullText", FullZone, lRecord, fValue, sText, 0, 0, Nothing, Nothing, enuTextFormat.enuTextFormatLeftTop)
    End Sub

    ''' <summary>
    ''' One bar a record from fLevel to the record's value, drawn as one line down and up again.
    ''' </summary>
    Public Overridable Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullHistogram
        ' When lEndRecord is before lStartRecord the count clamps to 0, giving empty arrays and a
        ' kept item with no points.
        Dim nNumRec As Integer = Math.Max(0, lEndRecord - lStartRecord + 1)
        ' Three points per record, level then value then level: records 10 to 12 give 9 points.
        Dim afX(3 * nNumRec - 1) As Single
        Dim afY(3 * nNumRec - 1) As Single

        ' With fLevel 0 and afValues(10) = 5, record 10 adds (10, 0), (10, 5), (10, 0); the next
        ' record's first point (11, 0) then joins along the level, so one polyline draws every
        ' bar.
        For j As Integer = 0 To nNumRec - 1
            afX(3 * j) = lStartRecord + j
            afX(3 * j + 1) = lStartRecord + j
            afX(3 * j + 2) = lStartRecord + j
            afY(3 * j) = fLevel
            ' Indexed by record number, so afValues needs at least lEndRecord + 1 values.
            afY(3 * j + 1) = afValues(lStartRecord + j)
            afY(3 * j + 2) = fLevel
        Next j
        ' All bars form a single item, drawn as one line.
        Keep("PlotFullHistogram", FullZone, afX, afY, lLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' Keeps the lowest of afScaleMinValue and the highest of afScaleMaxValue as the scale's two
    ''' values; the chart sizes the zone's scale from them.
    ''' </summary>
    Public Overridable Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullScaleAuto
        ' Min and max arrays {3, 1, 2} and {7, 9} give afY {1, 9}; with afX empty the item is only
        ' kept, never drawn.
        Keep("PlotFullScaleAuto", FullZone, New Single() {}, New Single() {ScaleValue(afScaleMinValue, False), ScaleValue(afScaleMaxValue, True)}, 0, enuLineStyle.enuLineStyleSolid, 0)
    End Sub

    ''' <summary>
    ''' Keeps the nNumTicks tick values and their labels in lScaleColor.
    ''' </summary>
    Public Overridable Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer) Implements IOTSystemPlot.PlotFullScaleCustom
        ' nNumTicks 0 gives empty arrays; afValues must hold at least nNumTicks values or
        ' Array.Copy throws.
        Dim afTicks(nNumTicks - 1) As Single
        Dim asLabels(nNumTicks - 1) As String

        Array.Copy(afValues, afTicks, nNumTicks)
        ' A missing or short asText leaves the remaining labels Nothing, which String.Join writes
        ' as empty: 3 ticks with labels {"Lo", "Hi"} join to "Lo", a tab, "Hi", a tab.
        If Not asText Is Nothing Then Array.Copy(asText, asLabels, Math.Min(nNumTicks, asText.Length))
        ' The joined labels set sText, so Keep keeps the item without drawing it; the scale color
        ' travels in nLineColor.
        Keep("PlotFullScaleCustom", FullZone, New Single() {}, afTicks, lScaleColor, enuLineStyle.enuLineStyleSolid, 0, String.Join(vbTab, asLabels))
    End Sub

    Public Overridable Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullMultiPolyLine
        KeepMultiPolyLine("PlotFullMultiPolyLine", FullZone, afX, afY, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth)
    End Sub

    ''' <summary>
    ''' The rectangle's outline, from lStartRec to lEndRec and from fLowValue to fHighValue.
    ''' </summary>
    Public Overridable Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceEngulfRect
        ' Five points trace the outline and close it: start-high, end-high, end-low, start-low,
        ' then back to start-high.
        Keep("PlotPriceEngulfRect", enuPCDChartZone.enuChartZonePricePlot, New Single() {lStartRec, lEndRec, lEndRec, lStartRec, lStartRec}, New Single() {fHighValue, fHighValue, fLowValue, fLowValue, fHighValue}, lLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' Keeps one item and, with a picture attached and plotting not disabled, draws its points
    ''' (two or more) as one line in nZone's scale.
    ''' </summary>
    Protected Sub Keep(ByVal sMember As String, ByVal nZone As enuPCDChartZone, ByVal afX() As Single, ByVal afY() As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, Optional ByVal sText As String = Nothing, Optional ByVal oSignals As IOTSignals = Nothing)
        ' TypePlotItem is a structure, so the list holds its own copy of the fields; the arrays
        ' inside are shared references, but every caller in this class builds them fresh for each
        ' call.
        Dim tItem As TypePlotItem

        tItem.sMember = sMember
        tItem.nZone = nZone
        tItem.afX = afX
        tItem.afY = afY
        tItem.nLineColor = nLineColor
        tItem.nLineStyle = nLineStyle
        tItem.nLineWidth = nLineWidth
        tItem.sText = sText
        tItem.oSignals = oSignals
        ' The item is kept before any check, so PlotItems records every call even when nothing is
        ' drawn.
        mcolPlotItems.Add(tItem)

        ' Drawing runs first and, when it returns True, has already set the picture's DrawScale;
        ' texts and custom scales stop here because sText is set, and single points because one
        ' point makes no line.
        If Not Drawing(nZone) OrElse afX.Length < 2 OrElse Not sText Is Nothing Then Exit Sub
        ' Style and width are set on the picture before PolyLine, so each item draws with its own
        ' settings.
        moPicture.LineStyle = nLineStyle
        moPicture.LineWidth = nLineWidth
        ' Only X passes through RecordX; the Y values go to the picture as given, in the zone's
        ' scale.
        Dim afPictureX(afX.Length - 1) As Single
        For j As Integer = 0 To afX.Length - 1
            afPictureX(j) = RecordX(afX(j))
        Next j
        ' afY must be at least as long as afX; every caller here whose item can be drawn passes
        ' arrays of equal length.
        moPicture.PolyLine(afPictureX, afY, afX.Length, nLineColor)
    End Sub

    ''' <summary>
    ''' The picture's X of a record; the base draws the record itself.
    ''' </summary>
    Protected Overridable Function RecordX(ByVal fRecord As Single) As Single
        ' Subclasses override this to map a record to the picture's X; KeepText uses it too, so
        ' lines and texts stay aligned.
        Return fRecord
    End Function

    ''' <summary>
    ''' True, with the picture's scale set to nZone's, when there is a picture to draw on and
    ''' plotting is not disabled.
    ''' </summary>
    Private Function Drawing(ByVal nZone As enuPCDChartZone) As Boolean
        ' Both the keep-only case and disabled plotting return before the scale is touched.
        If moPicture Is Nothing OrElse mbDisablePlotting Then Return False
        ' Setting the scale here puts every draw in Keep and KeepText in the zone it was asked
        ' for, even when calls switch between zones.
        moPicture.DrawScale = moPicture.GetScale(nZone)
        Return True
    End Function

    Private Sub KeepIndicator(ByVal sMember As String, ByVal nZone As enuPCDChartZone, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal afValues() As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        ' Same clamp as PlotFullHistogram: lStartRecord 5 with lEndRecord 4 gives no points.
        Dim nNumRec As Integer = Math.Max(0, lEndRecord - lStartRecord + 1)
        Dim afX(nNumRec - 1) As Single
        Dim afY(nNumRec - 1) As Single

        For j As Integer = 0 To nNumRec - 1
            ' Records 20 to 22 give X {20, 21, 22} and Y from afValues(20) to afValues(22).
            afX(j) = lStartRecord + j
            afY(j) = afValues(lStartRecord + j)
        Next j
        Keep(sMember, nZone, afX, afY, nLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub KeepPolyLine(ByVal sMember As String, ByVal nZone As enuPCDChartZone, ByVal anRecords() As Integer, ByVal afValues() As Single, ByVal nNumValues As Integer, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        ' nNumValues 0 gives empty arrays and a kept item with no points.
        Dim afX(nNumValues - 1) As Single
        Dim afY(nNumValues - 1) As Single

        For j As Integer = 0 To nNumValues - 1
            afX(j) = anRecords(j)
            afY(j) = afValues(j)
        Next j
        Keep(sMember, nZone, afX, afY, nLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' Keeps each line as one item.
    ''' </summary>
    Private Sub KeepMultiPolyLine(ByVal sMember As String, ByVal nZone As enuPCDChartZone, ByVal afX(,) As Single, ByVal afY(,) As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal alLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        For i As Integer = 0 To nNumLines - 1
            ' Each line takes its own point count, so the second dimension of afX and afY must
            ' reach the largest anNumPoints value.
            Dim afLineX(anNumPoints(i) - 1) As Single
            Dim afLineY(anNumPoints(i) - 1) As Single
            Dim nStyle As Short = anStyleIndex(i)

            For j As Integer = 0 To anNumPoints(i) - 1
                afLineX(j) = afX(i, j)
                afLineY(j) = afY(i, j)
            Next j
            ' Lines with fewer than two points are kept but not drawn.
            Keep(sMember, nZone, afLineX, afLineY, alLineColor(nStyle), anLineStyle(nStyle), anLineWidth(nStyle))
        Next i
    End Sub

    Private Sub KeepText(ByVal sMember As String, ByVal nZone As enuPCDChartZone, ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByVal oFont As Object, ByVal nFormat As enuTextFormat)
        ' Keep stores the text as a one-point item and does not draw it, so the text is drawn only
        ' by the call below.
        Keep(sMember, nZone, New Single() {lRecord}, New Single() {fValue}, 0, enuLineStyle.enuLineStyleSolid, 0, sText)
        ' Drawing is asked again so the picture's scale is the text's zone before Text runs.
        If Drawing(nZone) Then moPicture.Text(sText, RecordX(lRecord), fValue, fWidth, fHeight, oColor, oFont, nFormat)
    End Sub

    ''' <summary>
    ''' The highest (bMax) or lowest value of afValues; 0 when it has none.
    ''' </summary>
    Private Shared Function ScaleValue(ByVal afValues() As Single, ByVal bMax As Boolean) As Single
        ' No values, as Nothing or an empty array, count as 0, so PlotFullScaleAuto given no
        ' maximums keeps 0 as the top.
        If afValues Is Nothing OrElse afValues.Length = 0 Then Return 0
        If bMax Then Return afValues.Max
        Return afValues.Min
    End Function

End Class
