' Declares COM-visible drawing contracts that a trading system uses to paint onto a chart.
' IOTSystemPlot draws lines, indicators, polylines, text, markers, histograms and scales in three
' areas, named by the Price, Volume and Full prefixes. Only the Full members take afScaleMinValue
' and afScaleMaxValue, so that area's scale travels with every call. IOTSystemPlotEx repeats most
' of those drawing members and adds setup, teardown, graph bookkeeping, palette lookup and mouse
' handling. It does not inherit IOTSystemPlot, so a change to a shared drawing signature must be
' made in both.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Fixed COM identifier. Clients bind to the GUID and to the member layout, so neither may change
''' without breaking existing callers.
''' </summary>
<GuidAttribute("742B715D-E924-4595-9E76-5B5450C4695E")> _
Public Interface IOTSystemPlot

    ''' <summary>
    ''' Draws a segment from (lStartRecord, fStartValue) to (lEndRecord, fEndValue) in the price
    ''' area, with records as whole Integer positions. Color is a plain Integer here, while the text
    ''' calls take color as Object, so callers must supply each in the form its member expects.
    ''' </summary>
    Sub PlotPriceLine(ByVal lStartRecord As Integer, _
                      ByVal fStartValue As Single, _
                      ByVal lEndRecord As Integer, _
                      ByVal fEndValue As Single, _
                      ByVal lLineColor As Integer, _
                      ByVal nLineStyle As enuLineStyle, _
                      ByVal lLineWidth As Short)

    ''' <summary>
    ''' Adds an enuBarPos for each end to the PlotPriceLine parameters. The two endpoints can be
    ''' anchored at different positions within their bars.
    ''' </summary>
    Sub PlotPriceLineEx(ByVal lStartRecord As Integer, _
                        ByVal fStartValue As Single, _
                        ByVal nStartBarPos As enuBarPos, _
                        ByVal lEndRecord As Integer, _
                        ByVal fEndValue As Single, _
                        ByVal nEndBarPos As enuBarPos, _
                        ByVal lLineColor As Integer, _
                        ByVal nLineStyle As enuLineStyle, _
                        ByVal nLineWidth As Short)

    ''' <summary>
    ''' The record positions here are Single rather than Integer. A value such as 10.5 can be
    ''' passed, where the other line calls accept only whole records.
    ''' </summary>
    Sub PlotPriceLineExEx(ByVal fStartRecord As Single, _
                       ByVal fStartValue As Single, _
                       ByVal fEndRecord As Single, _
                       ByVal fEndValue As Single, _
                       ByVal lLineColor As Integer, _
                       ByVal nLineStyle As enuLineStyle, _
                       ByVal nLineWidth As Short)

    ''' <summary>
    ''' No record array or count is passed: lStartRecord and lEndRecord alone give the span.
    ''' afValues is ByRef, so the callee could replace the caller's array reference.
    ''' </summary>
    Sub PlotPriceIndicator(ByVal lStartRecord As Integer, _
                           ByVal lEndRecord As Integer, _
                           ByRef afValues() As Single, _
                           ByVal lLineColor As Integer, _
                           ByVal nLineStyle As enuLineStyle, _
                           ByVal lLineWidth As Short)

    ''' <summary>
    ''' anRecords and afValues are read as pairs, one record and one value per point. nNumValues
    ''' says how many pairs to use, so both arrays may be longer than the line. For example,
    ''' nNumValues = 3 with five-element arrays draws a line through three points.
    ''' </summary>
    Sub PlotPricePolyLine(ByRef anRecords() As Integer, _
                          ByRef afValues() As Single, _
                          ByVal nNumValues As Integer, _
                          ByVal lLineColor As Integer, _
                          ByVal nLineStyle As enuLineStyle, _
                          ByVal lLineWidth As Short)

    ''' <summary>
    ''' Full text overload. oColor and ofont are typed Object, so any value compiles under Option
    ''' Strict and a wrong type can only surface at run time inside the implementer. ofont is ByRef,
    ''' so the caller's font reference may be replaced.
    ''' </summary>
    Sub PlotPriceText(ByVal lRecord As Integer, _
                        ByVal fValue As Single, _
                        ByVal sText As String, _
                        ByVal fWidth As Single, _
                        ByVal fHeight As Single, _
                        ByVal oColor As Object, _
                        ByRef ofont As Object, _
                        ByVal nFormat As enuTextFormat)

    ''' <summary>
    ''' Short overload that takes only the position and the text. Size, color, font and format are
    ''' not passed.
    ''' </summary>
    Sub PlotPriceText(ByVal lRecord As Integer, _
                              ByVal fValue As Single, _
                              ByVal sText As String)

    ''' <summary>
    ''' Draws nNumLines lines in one call. afX and afY are two-dimensional, so each line keeps its
    ''' own set of coordinates. anNumPoints gives how many points of each line are used. The color,
    ''' style, width and style-index arrays are separate one-dimensional ByRef arrays.
    ''' </summary>
    Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, _
                               ByRef afY(,) As Single, _
                               ByRef anBox() As Integer, _
                               ByRef anNumPoints() As Integer, _
                               ByRef anStyleIndex() As Short, _
                               ByVal nNumLines As Integer, _
                               ByRef alLineColor() As Integer, _
                               ByRef anLineStyle() As enuLineStyle, _
                               ByRef anLineWidth() As Short)

    ''' <summary>
    ''' Draws one vertical marker: a single record with fHigh and fLow, unlike the line calls, which
    ''' take two records.
    ''' </summary>
    Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, _
                                  ByVal fHigh As Single, _
                                  ByVal fLow As Single, _
                                  ByVal lLineColor As Integer, _
                                  ByVal nLineStyle As enuLineStyle, _
                                  ByVal lLineWidth As Short)

    ''' <summary>
    ''' Takes the whole IOTSignals object, so the implementer reads the signals itself.
    ''' IOTSystemPlot has no matching price-area signal call; IOTSystemPlotEx adds one.
    ''' </summary>
    Sub PlotVolumeSignals(ByVal oSignal As IOTSignals)

    ''' <summary>
    ''' Same parameters in the same order as PlotPriceLine. A call moves between the price and
    ''' volume areas by changing only the method name.
    ''' </summary>
    Sub PlotVolumeLine(ByVal lStartRecord As Integer, _
                         ByVal fStartValue As Single, _
                         ByVal lEndRecord As Integer, _
                         ByVal fEndValue As Single, _
                         ByVal lLineColor As Integer, _
                         ByVal nLineStyle As enuLineStyle, _
                         ByVal lLineWidth As Short)

    ''' <summary>
    ''' Signature matches PlotPriceIndicator; the method name alone picks the volume area.
    ''' </summary>
    Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, _
                              ByVal lEndRecord As Integer, _
                              ByRef afValues() As Single, _
                              ByVal lLineColor As Integer, _
                              ByVal nLineStyle As enuLineStyle, _
                              ByVal lLineWidth As Short)

    ''' <summary>
    ''' Volume counterpart of PlotPricePolyLine, with the same pairing of anRecords and afValues and
    ''' the same nNumValues count.
    ''' </summary>
    Sub PlotVolumePolyLine(ByRef anRecords() As Integer, _
                              ByRef afValues() As Single, _
                              ByVal nNumValues As Integer, _
                              ByVal lLineColor As Integer, _
                              ByVal nLineStyle As enuLineStyle, _
                              ByVal lLineWidth As Short)

    ''' <summary>
    ''' As with PlotPriceText, color and font are Object and the font is ByRef.
    ''' </summary>
    Sub PlotVolumeText(ByVal lRecord As Integer, _
                            ByVal fValue As Single, _
                            ByVal sText As String, _
                            ByVal fWidth As Single, _
                            ByVal fHeight As Single, _
                            ByVal oColor As Object, _
                            ByRef ofont As Object, _
                            ByVal nFormat As enuTextFormat)

    Sub PlotVolumeText(ByVal lRecord As Integer, _
                                  ByVal fValue As Single, _
                                  ByVal sText As String)

    ''' <summary>
    ''' Every Full call carries the two scale arrays ByRef. Whatever the callee leaves in them is
    ''' what the caller sees, and what its next Full call receives if the same arrays are passed
    ''' again.
    ''' </summary>
    Sub PlotFullSignals(ByVal oSignal As IOTSignals, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' PlotPriceLine's parameters followed by the scale arrays. Pass the same afScaleMinValue and
    ''' afScaleMaxValue to each Full call that should share one scale.
    ''' </summary>
    Sub PlotFullLine(ByVal lStartRecord As Integer, _
                     ByVal fStartValue As Single, _
                     ByVal lEndRecord As Integer, _
                     ByVal fEndValue As Single, _
                     ByVal lLineColor As Integer, _
                     ByVal nLineStyle As enuLineStyle, _
                     ByVal lLineWidth As Short, _
                     ByRef afScaleMinValue() As Single, _
                     ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Indicator drawing in the full area; the span is again given only by the two records.
    ''' </summary>
    Sub PlotFullIndicator(ByVal lStartRecord As Integer, _
                        ByVal lEndRecord As Integer, _
                        ByRef afValues() As Single, _
                        ByVal lLineColor As Integer, _
                        ByVal nLineStyle As enuLineStyle, _
                        ByVal nLineWidth As Short, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Polyline in the full area; nNumValues still limits how many record and value pairs are used.
    ''' </summary>
    Sub PlotFullPolyLine(ByRef anRecords() As Integer, _
                        ByRef afValues() As Single, _
                        ByVal nNumValues As Integer, _
                        ByVal lLineColor As Integer, _
                        ByVal nLineStyle As enuLineStyle, _
                        ByVal lLineWidth As Short, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' The scale arrays sit right after sText and before the size, color, font and format values.
    ''' Its parameter order is therefore not PlotPriceText's order with extras appended, and
    ''' positional calls must follow this layout.
    ''' </summary>
    Sub PlotFullText(ByVal lRecord As Integer, _
                      ByVal fValue As Single, _
                      ByVal sText As String, _
                      ByRef afScaleMinValue() As Single, _
                      ByRef afScaleMaxValue() As Single, _
                      ByVal fWidth As Single, _
                      ByVal fHeight As Single, _
                      ByVal oColor As Object, _
                      ByRef ofont As Object, _
                      ByVal nFormat As enuTextFormat)

    ''' <summary>
    ''' Short text overload for the full area; only position, text and the scale arrays are passed.
    ''' </summary>
    Sub PlotFullText(ByVal lRecord As Integer, _
                              ByVal fValue As Single, _
                              ByVal sText As String, _
                              ByRef afScaleMinValue() As Single, _
                              ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' fLevel is one Single for the whole call, unlike afValues, which holds the per-record values.
    ''' </summary>
    Sub PlotFullHistogram(ByVal lStartRecord As Integer, _
                       ByVal lEndRecord As Integer, _
                       ByVal fLevel As Single, _
                       ByRef afValues() As Single, _
                       ByVal lLineColor As Integer, _
                       ByVal nLineStyle As enuLineStyle, _
                       ByVal nLineWidth As Short, _
                       ByRef afScaleMinValue() As Single, _
                       ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Takes nothing but the two scale arrays, both ByRef, so any effect it has on the caller's
    ''' side comes through them.
    ''' </summary>
    Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, _
                         ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' nNumTicks is a Short count that goes with afValues and asText. bDefaultLabels and
    ''' lScaleColor are single values for the whole scale.
    ''' </summary>
    Sub PlotFullScaleCustom(ByVal nNumTicks As Short, _
                        ByRef afValues() As Single, _
                        ByRef asText() As String, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single, _
                        ByVal bDefaultLabels As Boolean, _
                        ByVal lScaleColor As Integer)

    ''' <summary>
    ''' Same layout as PlotPriceMultiPolyLine, with the two scale arrays appended.
    ''' </summary>
    Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, _
                              ByRef afY(,) As Single, _
                              ByRef anBox() As Integer, _
                              ByRef anNumPoints() As Integer, _
                              ByRef anStyleIndex() As Short, _
                              ByVal nNumLines As Integer, _
                              ByRef alLineColor() As Integer, _
                              ByRef anLineStyle() As enuLineStyle, _
                              ByRef anLineWidth() As Short, _
                              ByRef afScaleMinValue() As Single, _
                              ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Rectangle spanning lStartRec to lEndRec between fHighValue and fLowValue. It takes no scale
    ''' arrays, so it is a price-area call despite its place after the Full members.
    ''' </summary>
    Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, _
                            ByVal lEndRec As Integer, _
                            ByVal fHighValue As Single, _
                            ByVal fLowValue As Single, _
                            ByVal lLineColor As Integer, _
                            ByVal nLineStyle As enuLineStyle, _
                            ByVal nLineWidth As Short)

End Interface

''' <summary>
''' Separate GUID from IOTSystemPlot, so COM treats the two as unrelated interfaces even though
''' their drawing members overlap.
''' </summary>
<GuidAttribute("8C1BEFB4-8926-4217-8619-0D9AA7B6DB48")> _
Public Interface IOTSystemPlotEx

    ''' <summary>
    ''' Supplies, in one call, the graph manager, the object passed as oDP, periodicity,
    ''' compression, caption, plot type and plot area. GraphManager, Periodicity, Compression,
    ''' Caption and PlotType have no setters, so this call is the only way the interface offers to
    ''' give them values. nCompression is a Short, capped at 32767.
    ''' </summary>
    Sub Initialize(ByVal oManager As IOTGraphManager, _
                   ByVal oDP As IOTDP, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal sCaption As String, _
                   ByVal nPlotType As enuPlotType, _
                   ByVal nPlotarea As enuPCDChartZone)

    Property DP() As IOTDP

    ' Parent call with True when closing the chart
    Sub Terminate(ByVal bGraphsOnly As Boolean)

    ReadOnly Property GraphManager() As IOTGraphManager
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short

    ' Returns the virtual child.  This is typically a parent link.
    Function GetChild() As Object

    ' Sets the parent, virtual child manually, this is required for 
    ' cloning.
    Sub SetChild(ByVal oVal As Object)

    ' The vbaGUID
    Property ProgID() As String

    ' The current graph zone associated with the plot
    Property PlotArea() As enuPCDChartZone

    ' Set to true to disable plotting during paint sequence when needed.
    Property DisablePlotting() As Boolean

    ' Applies to system plots only, is set to true if the plot should plot signals.
    Property Selected() As Boolean

    ' This is used for drawing, returns the pallet from the pallet list.
    ' It is also used for hittesting in HitTest functions.
    Default ReadOnly Property Palette(ByVal nPalletIndex As enuPCDPalette) As Integer

    ' Plots the supplied generic system signals for all supplied signals
    ' using the current signal list
    Sub PlotPriceSignals(ByVal oSignals As IOTSignals)

    ''' <summary>
    ''' The price drawing members below keep the signatures of the matching IOTSystemPlot members,
    ''' so a call written against one compiles against the other. PlotPriceLineExEx has no
    ''' counterpart here.
    ''' </summary>
    Sub PlotPriceLine(ByVal lStartRecord As Integer, _
                      ByVal fStartValue As Single, _
                      ByVal lEndRecord As Integer, _
                      ByVal fEndValue As Single, _
                      ByVal lLineColor As Integer, _
                      ByVal nLineStyle As enuLineStyle, _
                      ByVal lLineWidth As Short)

    Sub PlotPriceIndicator(ByVal lStartRecord As Integer, _
                           ByVal lEndRecord As Integer, _
                           ByRef afValues() As Single, _
                           ByVal lLineColor As Integer, _
                           ByVal nLineStyle As enuLineStyle, _
                           ByVal lLineWidth As Short)

    Sub PlotPricePolyLine(ByRef anRecords() As Integer, _
                          ByRef afValues() As Single, _
                          ByVal nNumValues As Integer, _
                          ByVal lLineColor As Integer, _
                          ByVal nLineStyle As enuLineStyle, _
                          ByVal lLineWidth As Short)

    ''' <summary>
    ''' Object-typed color and ByRef Object font, as in IOTSystemPlot.PlotPriceText.
    ''' </summary>
    Sub PlotPriceText(ByVal lRecord As Integer, _
                        ByVal fValue As Single, _
                        ByVal sText As String, _
                        ByVal fWidth As Single, _
                        ByVal fHeight As Single, _
                        ByVal oColor As Object, _
                        ByRef ofont As Object, _
                        ByVal nFormat As enuTextFormat)

    Sub PlotPriceText(ByVal lRecord As Integer, _
                              ByVal fValue As Single, _
                              ByVal sText As String)

    Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, _
                               ByRef afY(,) As Single, _
                               ByRef anBox() As Integer, _
                               ByRef anNumPoints() As Integer, _
                               ByRef anStyleIndex() As Short, _
                               ByVal nNumLines As Integer, _
                               ByRef alLineColor() As Integer, _
                               ByRef anLineStyle() As enuLineStyle, _
                               ByRef anLineWidth() As Short)

    Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, _
                                  ByVal fHigh As Single, _
                                  ByVal fLow As Single, _
                                  ByVal lLineColor As Integer, _
                                  ByVal nLineStyle As enuLineStyle, _
                                  ByVal lLineWidth As Short)

    ''' <summary>
    ''' Positioned by the whole record nX1 and the value fY1, with a single Single radius. Unlike
    ''' the other shape calls, color is named nLineColor here.
    ''' </summary>
    Sub PlotPriceEllipse(ByVal nX1 As Integer, _
                       ByVal fY1 As Single, _
                       ByVal fRadius As Single, _
                       ByVal nLineColor As Integer, _
                       ByVal nLineStyle As enuLineStyle, _
                       ByVal nLineWidth As Short)

    ' Plot a classic filled arrow
    Sub PlotPriceArrow(ByVal nX1 As Integer, _
                       ByVal fY1 As Single, _
                       ByVal bArrowUp As Boolean, _
                       ByVal nFillColor As Integer)

    ' Same as PlotPriceLine with the bar position of each record
    Sub PlotPriceLineEx(ByVal lStartRecord As Integer, _
                          ByVal fStartValue As Single, _
                          ByVal nStartBarPos As enuBarPos, _
                          ByVal lEndRecord As Integer, _
                          ByVal fEndValue As Single, _
                          ByVal nEndBarPos As enuBarPos, _
                          ByVal lLineColor As Integer, _
                          ByVal nLineStyle As enuLineStyle, _
                          ByVal nLineWidth As Short)

    ' Plots the supplied generic system signals for all supplied signals
    ' using the current signal list
    Sub PlotVolumeSignals(ByVal oSignal As IOTSignals)

    ''' <summary>
    ''' Volume members mirror IOTSystemPlot's volume members parameter for parameter.
    ''' </summary>
    Sub PlotVolumeLine(ByVal lStartRecord As Integer, _
                         ByVal fStartValue As Single, _
                         ByVal lEndRecord As Integer, _
                         ByVal fEndValue As Single, _
                         ByVal lLineColor As Integer, _
                         ByVal nLineStyle As enuLineStyle, _
                         ByVal lLineWidth As Short)

    Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, _
                              ByVal lEndRecord As Integer, _
                              ByRef afValues() As Single, _
                              ByVal lLineColor As Integer, _
                              ByVal nLineStyle As enuLineStyle, _
                              ByVal lLineWidth As Short)

    Sub PlotVolumePolyLine(ByRef anRecords() As Integer, _
                              ByRef afValues() As Single, _
                              ByVal nNumValues As Integer, _
                              ByVal lLineColor As Integer, _
                              ByVal nLineStyle As enuLineStyle, _
                              ByVal lLineWidth As Short)

    Sub PlotVolumeText(ByVal lRecord As Integer, _
                            ByVal fValue As Single, _
                            ByVal sText As String, _
                            ByVal fWidth As Single, _
                            ByVal fHeight As Single, _
                            ByVal oColor As Object, _
                            ByRef ofont As Object, _
                            ByVal nFormat As enuTextFormat)

    Sub PlotVolumeText(ByVal lRecord As Integer, _
                                  ByVal fValue As Single, _
                                  ByVal sText As String)

    ''' <summary>
    ''' Full members take the two ByRef scale arrays on every call, as in IOTSystemPlot.
    ''' </summary>
    Sub PlotFullSignals(ByVal oSignal As IOTSignals, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single)

    Sub PlotFullLine(ByVal lStartRecord As Integer, _
                     ByVal fStartValue As Single, _
                     ByVal lEndRecord As Integer, _
                     ByVal fEndValue As Single, _
                     ByVal lLineColor As Integer, _
                     ByVal nLineStyle As enuLineStyle, _
                     ByVal lLineWidth As Short, _
                     ByRef afScaleMinValue() As Single, _
                     ByRef afScaleMaxValue() As Single)

    Sub PlotFullIndicator(ByVal lStartRecord As Integer, _
                        ByVal lEndRecord As Integer, _
                        ByRef afValues() As Single, _
                        ByVal lLineColor As Integer, _
                        ByVal nLineStyle As enuLineStyle, _
                        ByVal nLineWidth As Short, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single)

    Sub PlotFullPolyLine(ByRef anRecords() As Integer, _
                        ByRef afValues() As Single, _
                        ByVal nNumValues As Integer, _
                        ByVal lLineColor As Integer, _
                        ByVal nLineStyle As enuLineStyle, _
                        ByVal lLineWidth As Short, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Same parameter order as IOTSystemPlot.PlotFullText: the scale arrays precede the size,
    ''' color, font and format values.
    ''' </summary>
    Sub PlotFullText(ByVal lRecord As Integer, _
                      ByVal fValue As Single, _
                      ByVal sText As String, _
                      ByRef afScaleMinValue() As Single, _
                      ByRef afScaleMaxValue() As Single, _
                      ByVal fWidth As Single, _
                      ByVal fHeight As Single, _
                      ByVal oColor As Object, _
                      ByRef ofont As Object, _
                      ByVal nFormat As enuTextFormat)

    Sub PlotFullText(ByVal lRecord As Integer, _
                              ByVal fValue As Single, _
                              ByVal sText As String, _
                              ByRef afScaleMinValue() As Single, _
                              ByRef afScaleMaxValue() As Single)

    Sub PlotFullHistogram(ByVal lStartRecord As Integer, _
                       ByVal lEndRecord As Integer, _
                       ByVal fLevel As Single, _
                       ByRef afValues() As Single, _
                       ByVal lLineColor As Integer, _
                       ByVal nLineStyle As enuLineStyle, _
                       ByVal nLineWidth As Short, _
                       ByRef afScaleMinValue() As Single, _
                       ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Works only through the two ByRef scale arrays passed by the caller.
    ''' </summary>
    Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, _
                         ByRef afScaleMaxValue() As Single)

    Sub PlotFullScaleCustom(ByVal nNumTicks As Short, _
                        ByRef afValues() As Single, _
                        ByRef asText() As String, _
                        ByRef afScaleMinValue() As Single, _
                        ByRef afScaleMaxValue() As Single, _
                        ByVal bDefaultLabels As Boolean, _
                        ByVal lScaleColor As Integer)

    Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, _
                              ByRef afY(,) As Single, _
                              ByRef anBox() As Integer, _
                              ByRef anNumPoints() As Integer, _
                              ByRef anStyleIndex() As Short, _
                              ByVal nNumLines As Integer, _
                              ByRef alLineColor() As Integer, _
                              ByRef anLineStyle() As enuLineStyle, _
                              ByRef anLineWidth() As Short, _
                              ByRef afScaleMinValue() As Single, _
                              ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Price-area rectangle with no scale arrays, identical to the IOTSystemPlot member.
    ''' </summary>
    Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, _
                            ByVal lEndRec As Integer, _
                            ByVal fHighValue As Single, _
                            ByVal fLowValue As Single, _
                            ByVal lLineColor As Integer, _
                            ByVal nLineStyle As enuLineStyle, _
                            ByVal nLineWidth As Short)


    ''' <summary>
    ''' PlotType has no setter, so it keeps the value given through Initialize's nPlotType unless
    ''' the implementer changes it itself.
    ''' </summary>
    ReadOnly Property PlotType() As enuPlotType
    ''' <summary>
    ''' Name is settable, while Caption has no setter. The two can therefore hold different text.
    ''' </summary>
    Property Name() As String
    ReadOnly Property Caption() As String

    ''' <summary>
    ''' Receives the point (fX, fY) along with an origin and a width and height. The Boolean result
    ''' tells the caller whether this plot handled the mouse input.
    ''' </summary>
    Function MouseHandled(ByVal fX As Single, ByVal fY As Single, _
                          ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                          ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

    ' Critical Functions that the framework requires to manage the system engine
    Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Each added graph is tied to a zone. ContainsGraph lets a caller check first so the same
    ''' graph is not added twice.
    ''' </summary>
    Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone)
    Function NumGraphs() As Integer
    ''' <summary>
    ''' With NumGraphs as the count, lets a caller walk every graph by index.
    ''' </summary>
    Function GetGraph(ByVal lIndex As Integer) As IOTGraph
End Interface
