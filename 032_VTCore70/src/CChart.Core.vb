Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTGraphs70
Imports VTUtility70

''' <summary>
''' The chart: a symbol's bars (a DP, with its real-time data when it has one) drawn through a
''' picture device (IOTPicture), with the plots of its indicators and systems and its graphs
''' (drawing tools). The chart is itself the IOTPicture its plots and graphs draw on: they draw in
''' user units (X the bars' TBO, Y the price or value) of a chart area, which the chart turns into
''' the device's pixels and clips to the area.
''' A chart window makes the device and the chart, and calls Initialize, SetData, Resize and
''' Redraw; it hands its mouse and keys to the IOTGraphManager members.
''' </summary>
Partial Public Class CChart

#Region " Types "

    ''' <summary>
    ''' The chart's areas, each a scale of matScales: price, volume and the full plots have the
    ''' number of their chart zone (enuPCDChartZone), each full plot's scale its zone's plus 16.
    ''' enuChartAreaFullPlot stands for any full plot; in enuChartAreaZMin the coordinates are the
    ''' device's. Scales made by CreateScale follow enuNumChartAreas.
    ''' </summary>
    Private Enum enuChartArea
        enuChartAreaAll = 0
        enuChartAreaPrice = 1
        enuTechGraph = 1
        enuChartAreaPriceScale = 2
        enuChartAreaVolume = 3
        enuChartAreaVolumeScale = 4
        enuChartAreaDates = 49
        enuChartAreaTemplate = 50
        enuChartAreaLockTimeFrame = 51
        enuChartAreaLockSymbol = 52
        enuChartAreaLockAutoScale = 53
        enuChartAreaBidAsk = 54
        enuChartAreaLockGroup = 55
        enuChartAreaFullPlot = 56
        enuChartAreaChevrons = enuUserScales.enuDataPlusTitleVolma
        enuChartAreaZMin = 62
        enuNumChartAreas = 64
    End Enum

    Private Enum enuDataValuesWinPos
        enuTopLeftWin
        enuBottomLeftWin
        enuTopRightWin
        enuBottomRightWin
    End Enum

    Private Structure tPoint
        Public fX As Single
        Public fY As Single
    End Structure

    ''' <summary>
    ''' A chart zone: shown, its number of plots, its share of the chart's height (full plots)
    ''' and its caption.
    ''' </summary>
    Private Structure tPlotInfo
        Public bVisible As Boolean
        Public nNumPlots As Integer
        Public fHeightPercent As Single
        Public sCaption As String
    End Structure

#End Region

#Region " Fields "

    Private Const mlEXITCOLOR As Integer = &HFF000000
    Private Const BAR_SPACING As Single = 6
    Private Const MARGIN_BARS As Integer = 3
    Private Const SCALE_WIDTH As Single = 64
    Private Const STRIP_HEIGHT As Single = 18
    Private Const VOLUME_PERCENT As Single = 0.15
    Private Const TEMPLATE_WIDTH As Single = 160
    Private Const LOCK_WIDTH As Single = 64
    Private Shared ReadOnly manDefaultLineColor() As Integer = {&HFF0000C0, &HFFC00000, &HFF008080, &HFF800080}

    Private moPicture As IOTPicture
    Private moDP As COTDPBase
    Private moRTData As IOTRTData
    Private WithEvents moTemplate As CChartTemplate
    Private moAnalyze As IAnalyze
    Private moMenuEvent As INSChartMenuEvents
    Private ReadOnly moIndicators As New VTIndi70.CIndicatorLib
    Private msChartID As String = String.Empty

    Private matScales(enuChartArea.enuNumChartAreas - 1) As TypeUserScale
    Private ReadOnly matPlotInfo(enuChartArea.enuNumChartAreas - 1) As tPlotInfo
    Private ReadOnly mcolPlots As New Generic.List(Of IOTSystemPlotEx)
    Private ReadOnly mcolSystemPlots As New Generic.Dictionary(Of String, IOTSystemPlotEx)
    Private ReadOnly mcolFilterPlots As New Generic.Dictionary(Of String, IOTSystemPlotEx)
    Private ReadOnly mcolGraphs As New Generic.List(Of IOTGraph)
    ''' <summary>
    ''' Each system plot's positions from its last analysis over mnSignalCacheNumRec bars.
    ''' </summary>
    Private ReadOnly mcolSignalCache As New Generic.Dictionary(Of IOTSystemPlotEx, Integer())
    Private mnSignalCacheNumRec As Integer
    Private moSelectedGraph As IOTGraph
    Private mnGraphMode As enuPCDGraphMode
    Private mnNumFullPlots As Integer

    Private mfOriginX As Single
    Private mfOriginY As Single
    Private mfWidth As Single
    Private mfHeight As Single
    Private mfOnePixelSizeX As Single = 1
    Private mfOnePixelSizeY As Single = 1
    Private mfLeftMargin As Single = 2
    ''' <summary>
    ''' Width of the strip between the data areas and their scales where the trade plans' chevrons
    ''' go (0 without chevrons).
    ''' </summary>
    Private mfChevronWidth As Single
    Private moTradePlanPlot As IOTSystemPlotEx

    Private mnPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily
    Private mnCompression As Short = 1
    Private mnFirstRec As Integer
    Private mnLastRec As Integer = -1
    Private mlTBOLeftDate As Integer
    Private mlTBORightDate As Integer
    Private mdRightDate As Date
    Private mdBTStartDate As Date
    Private mdBTEndDate As Date
    Private mnNumRec As Integer
    Private mfAdjustDateOffsetLabmode As Single

    Private mlDrawScale As Integer = enuChartArea.enuChartAreaPrice
    Private mlGraphScale As Integer = enuChartArea.enuChartAreaPrice
    Private mnLineStyle As enuLineStyle = enuLineStyle.enuLineStyleSolid
    Private mnLineWidth As Short = 1
    Private mfCurrentX As Single
    Private mfCurrentY As Single
    Private mbUseClip As Boolean = True
    Private mbPriceMagnet As Boolean
    Private mnPriceScalePosition As enuPriceScalePosition
    Private moFont As stdole.Font
    Private moGraphFont As stdole.Font
    Private mbDirty As Boolean = True
    Private mbDirtyGraphs As Boolean
    Private mbNeedToUpdatePlots As Boolean
    Private mbLogScale As Boolean
    Private mbSelected As Boolean
    Private moTag As Object
    Private mnNotifyTag As Integer

    Private mlChartBuffer As Integer
    Private mlGraphBuffer As Integer
    Private mlLocksBuffer As Integer
    Private mlBidAskBuffer As Integer
    Private mlDataValuesBuffer As Integer
    Private mlTexture As Integer

    Private mlColorBackground As Integer
    Private mlColorText As Integer
    Private mlColorBarUp As Integer
    Private mlColorBarDown As Integer
    Private mlColorVolume As Integer
    Private mlColorFrame As Integer
    Private mlColorRTStatsBackground As Integer
    Private mlColorRTStatsText As Integer
    Private mlColorDataValuesBackground As Integer
    Private mlColorDataValuesText As Integer

    Private mbCrosshairs As Boolean
    Private mfCrosshairsX As Single
    Private mfCrosshairsY As Single
    Private mnUseDataValuesWinPos As enuDataValuesWinPos
    Private mbDebug As Boolean
    Private ReadOnly manRTFields() As enuChartField = {enuChartField.enuChartFieldLast, enuChartField.enuChartFieldNet, enuChartField.enuChartFieldNetPct, enuChartField.enuChartFieldVolume}
    Private ReadOnly mnNumRTFields As Integer = manRTFields.Length
    Private mbShowBidAsk As Boolean = True
    Private mbTemplateDropdownVisible As Boolean = True
    Private mbShortButtons As Boolean
    Private mbLockTimeFrame As Boolean
    Private mbLockTimeframeVisible As Boolean
    Private mbLockSymbol As Boolean
    Private mbLockSymbolVisible As Boolean
    Private mbLockAutoScale As Boolean
    Private mbLockAutoScaleVisible As Boolean
    Private mbLockGroupVisible As Boolean
    Private mnLockType As enuLockType

#End Region

#Region " Chart window "

    ''' <summary>
    ''' A chart in the default template (the one kept as "Default" when the template manager runs).
    ''' </summary>
    Public Sub New()
        If goChartTemplateMgr Is Nothing Then
            moTemplate = New CChartTemplate
        Else
            moTemplate = goChartTemplateMgr.GetTemplate("Default", True)
        End If
        TakeTemplateColors()
    End Sub

    ''' <summary>
    ''' Gives the chart the device it draws through and its name (the chart window's ID, which
    ''' the broker manager's buffers are kept under). The chart makes its buffers on the device.
    ''' </summary>
    Public Sub Initialize(ByVal oPicture As IOTPicture, ByVal sChartID As String)
        Dim sNativeInfo As String = String.Empty
        Try
            moPicture = oPicture
            msChartID = sChartID
            If oPicture.OnePixelSizeX > 0 Then mfOnePixelSizeX = oPicture.OnePixelSizeX
            If oPicture.OnePixelSizeY > 0 Then mfOnePixelSizeY = oPicture.OnePixelSizeY
            mlChartBuffer = oPicture.CreateBuffer(Me, enuZOrder.enuZOrderBack, "Chart")
            mlLocksBuffer = oPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Locks")
            mlBidAskBuffer = oPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Real-time stats")
            mlGraphBuffer = oPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, "Graphs")
            mlDataValuesBuffer = oPicture.CreateBuffer(Me, enuZOrder.enuZOrderFrontFront, "Data values")
            SetDirty("Initialize")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the bars of oDP, the last of them at the right; oRTData, the symbol's real-time data
    ''' (or Nothing), gives the real-time stats and the other timeframes.
    ''' </summary>
    Public Sub SetData(ByVal oDP As IOTDP, Optional ByVal oRTData As IOTRTData = Nothing)
        moDP = CType(oDP, COTDPBase)
        moRTData = oRTData
        mnPeriodicity = oDP.Periodicity
        mnCompression = oDP.Compression
        mdRightDate = Date.MinValue
        For Each oPlot As IOTSystemPlotEx In mcolPlots
            oPlot.DP = oDP
        Next
        MakeScales()
        SetDirty("SetData")
    End Sub

    ''' <summary>
    ''' The chart's size in the device's pixels.
    ''' </summary>
    Public Sub Resize(ByVal fWidth As Single, ByVal fHeight As Single)
        IOTGraph_Move(mfOriginX, mfOriginY, fWidth, fHeight)
    End Sub

    ''' <summary>
    ''' Draws the whole chart again and shows it.
    ''' </summary>
    Public Sub Redraw()
        If moPicture Is Nothing Then Exit Sub
        IOTPicture_Refresh()
    End Sub

    ''' <summary>
    ''' Plots an indicator plug-in in chart zone nChartZone (the price plot, or a full plot that
    ''' GetPlotArea gives); a plug-in without lines set is given default lines.
    ''' </summary>
    Public Function AddIndicator(ByVal oIndicator As CIndicatorBase, ByVal sProgID As String, ByVal nChartZone As enuPCDChartZone) As IOTSystemPlotEx
        Return AddPlot(oIndicator, sProgID, enuPlotType.enuPlotTypeIndicator, nChartZone, True)
    End Function

    ''' <summary>
    ''' Plots a trading system over the price plot: its lines, and an arrow at each trade's entry.
    ''' </summary>
    Public Function AddSystem(ByVal oSystem As CSystemBase, ByVal sProgID As String) As IOTSystemPlotEx
        Return AddPlot(oSystem, sProgID, enuPlotType.enuPlotTypeSystem, enuPCDChartZone.enuChartZonePricePlot, True)
    End Function

    ''' <summary>
    ''' The chart's template; its colors and plots are the chart's.
    ''' </summary>
    Public ReadOnly Property Template() As CChartTemplate
        Get
            Return moTemplate
        End Get
    End Property

    ''' <summary>
    ''' Takes the template kept under sName, with its plots in place of the chart's.
    ''' </summary>
    Public Sub ApplyTemplate(ByVal sName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTemplate As CChartTemplate = goChartTemplateMgr.GetTemplate(sName, False)
            Dim oPlots As New CPlotTemplateCollectionCore

            If oTemplate Is Nothing Then Exit Sub
            For Each oPlot As IOTSystemPlotEx In mcolPlots.ToArray
                IOTGraphManager_DeleteSystemPlot(oPlot)
            Next
            moTemplate = oTemplate
            TakeTemplateColors()
            moTemplate.GetPlots(oPlots)
            For j As Integer = 0 To oPlots.Count - 1
                With oPlots(j)
                    Dim oChild As Object = .Plottable
                    If oChild Is Nothing Then oChild = CreateObject(.ProgID)
                    If TypeOf oChild Is CPlottableBase Then
                        CType(oChild, CPlottableBase).NumParameters = .Parameters.Length
                        For k As Integer = 0 To .Parameters.Length - 1
                            CType(oChild, CPlottableBase).ParameterValue(k) = .Parameters(k)
                        Next k
                    End If
                    AddPlot(oChild, .ProgID, .Type, If(.PlotArea >= enuPCDChartZone.enuChartZonePlot1, IOTPicture_GetPlotArea(.ProgID, .Type), .PlotArea), False)
                End With
            Next j
            RefreshIfShown("ApplyTemplate")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The chart's popup menu: the Systems, Measurements and Templates menus. MenuClick takes
    ''' its clicks.
    ''' </summary>
    Public Function CreatePopupMenu() As CMenuItem
        Dim oMenu As New CMenuItem

        oMenu.Initialize(TL("Chart"), "Chart", False)
        oMenu.AddItem(CreateSystemsMenu(TL("Systems"), "Systems"))
        oMenu.AddItem(CreateMeasurementsMenu(TL("Measurements"), "Measurements"))
        oMenu.AddItem(CreateTemplateApplyMenu(Me, TL("Templates"), "Templates"))
        Return oMenu
    End Function

    ''' <summary>
    ''' A click on the popup menu: a system (by its short name) is plotted, a template applied.
    ''' </summary>
    Public Sub MenuClick(ByVal sParentId As String, ByVal sId As String)
        If sParentId = "Systems" Then
            For Each sProgID As String In modSDK.gcolAllSystemObjects.Keys
                If modSDK.gcolAllSystemObjects(sProgID).ShortName = sId Then AddSystem(modSDK.gcolAllSystemObjects(sProgID), sProgID)
            Next
        ElseIf sParentId.StartsWith("Templates") Then
            ApplyTemplate(sId)
        End If
    End Sub

    ''' <summary>
    ''' The lab mode's shift of the right date, in bars; the trade plans draw no option curves
    ''' while it is positive.
    ''' </summary>
    Public Property AdjustDateOffset() As Single
        Get
            Return mfAdjustDateOffsetLabmode
        End Get
        Set(ByVal Value As Single)
            mfAdjustDateOffsetLabmode = Value
        End Set
    End Property

#End Region

#Region " Plots "

    Private Function AddPlot(ByVal oChild As Object, ByVal sProgID As String, ByVal nPlotType As enuPlotType, ByVal nChartZone As enuPCDChartZone, ByVal bToTemplate As Boolean) As IOTSystemPlotEx
        Dim oPlottable As CPlottableBase = TryCast(oChild, CPlottableBase)
        Dim oPlotTemplate As New CPlotTemplate With {.ProgID = sProgID, .Type = nPlotType, .PlotArea = nChartZone}
        Dim oPlot As IOTSystemPlotEx

        If Not oPlottable Is Nothing Then
            If oPlottable.NumLines = 0 Then
                For j As Integer = 0 To manDefaultLineColor.Length - 1
                    oPlottable.SetLine(j, CUtility.ReverseColor(manDefaultLineColor(j)), enuLineStyle.enuLineStyleSolid, 1)
                Next j
            End If
            oPlotTemplate.Parameters = New Single(oPlottable.NumParameters - 1) {}
            For j As Integer = 0 To oPlottable.NumParameters - 1
                oPlotTemplate.Parameters(j) = oPlottable.ParameterValue(j)
            Next j
        End If
        oPlot = SetupSystemPlot(oChild, sProgID, sProgID.Substring(sProgID.LastIndexOf("."c) + 1), nPlotType, sProgID, nChartZone)
        mcolPlots.Add(oPlot)
        If nPlotType = enuPlotType.enuPlotTypeSystem Then mcolSystemPlots(sProgID) = oPlot
        If nChartZone >= enuPCDChartZone.enuChartZonePlot1 Then matPlotInfo(nChartZone).sCaption = oPlot.Caption
        If bToTemplate Then
            SwitchToCustomIfApplicable()
            moTemplate.AddPlot(oPlotTemplate)
        End If
        MakeScales()
        SetDirty("AddPlot")
        Return oPlot
    End Function

    ''' <summary>
    ''' Lets the plot's indicator or system plot on the chart's data.
    ''' </summary>
    Private Sub PlotPlotObject(ByVal oSystemPlot As IOTSystemPlotEx)
        Dim oPlot As CSystemPlotBase = TryCast(oSystemPlot, CSystemPlotBase)
        Dim oChild As Object = oSystemPlot.GetChild

        If moDP Is Nothing OrElse oPlot Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub
        If TypeOf oChild Is CIndicatorBase Then
            CType(oChild, CIndicatorBase).Plot(moDP, moIndicators, CType(oSystemPlot, CSystemPlotExBase), Nothing)
        ElseIf TypeOf oChild Is CSystemBase Then
            Dim oSignals As New VTVotingEngine70.CSignals
            CType(oChild, CSystemBase).CreateSignals(0, moDP.NumRec - 1, moDP, oSignals, moIndicators)
            CType(oChild, CSystemBase).CreatePlot(moDP, oSignals, moIndicators, oPlot)
        End If
    End Sub

    ''' <summary>
    ''' The chart's analysis in a chart speed mode, giving the vote of its systems on the last bar:
    ''' long or short where more systems hold that position than the other, else none. The entire
    ''' chart plots every plot over every bar (without drawing) besides; the vote line only runs the
    ''' systems' signals over every bar; cache signals takes each system's positions kept from its
    ''' last run while the number of bars is the same; the focus-list signal only runs the signals
    ''' over the last bar alone.
    ''' </summary>
    Public Function AnalyzeSignal(ByVal nSpeed As enuChartSpeed) As enuSignals
        Dim nVote As Integer

        If moDP Is Nothing OrElse moDP.NumRec = 0 Then Return enuSignals.enuSignalsNone
        If nSpeed = enuChartSpeed.enuAnalyzeEntireChart Then
            For Each oPlot As IOTSystemPlotEx In mcolPlots
                oPlot.Terminate(True)
                oPlot.DP = moDP
                oPlot.DisablePlotting = True
                PlotPlotObject(oPlot)
                oPlot.DisablePlotting = False
            Next
        End If
        If mnSignalCacheNumRec <> moDP.NumRec Then mcolSignalCache.Clear()
        mnSignalCacheNumRec = moDP.NumRec
        For Each oPlot As IOTSystemPlotEx In mcolSystemPlots.Values
            Dim anPositions() As Integer = Nothing
            If nSpeed <> enuChartSpeed.enuCacheSignals OrElse Not mcolSignalCache.TryGetValue(oPlot, anPositions) Then
                Dim oSignals As New VTVotingEngine70.CSignals
                CType(oPlot.GetChild, CSystemBase).CreateSignals(If(nSpeed = enuChartSpeed.enuFocusListSignalOnly, moDP.NumRec - 1, 0), moDP.NumRec - 1, moDP, oSignals, moIndicators)
                anPositions = oSignals.Positions(moDP.NumRec)
                If nSpeed = enuChartSpeed.enuCacheSignals Then mcolSignalCache(oPlot) = anPositions
            End If
            If anPositions(moDP.NumRec - 1) = enuSignals.enuSignalsLong Then nVote += 1
            If anPositions(moDP.NumRec - 1) = enuSignals.enuSignalsShort Then nVote -= 1
        Next
        Return If(nVote > 0, enuSignals.enuSignalsLong, If(nVote < 0, enuSignals.enuSignalsShort, enuSignals.enuSignalsNone))
    End Function

    ''' <summary>
    ''' An arrow at the entry of each trade of the signals the plot keeps: up under a long's bar,
    ''' down over a short's.
    ''' </summary>
    Private Sub DrawPlotSignals(ByVal oSystemPlot As IOTSystemPlotEx)
        Dim oPlot As CSystemPlotBase = TryCast(oSystemPlot, CSystemPlotBase)
        Dim nEntry, nExit, nNext, nLast As Integer
        Dim fEntry As Single
        Dim bLong As Boolean

        If oPlot Is Nothing Then Exit Sub
        mlDrawScale = enuChartArea.enuChartAreaPrice
        For Each tItem As CSystemPlotBase.TypePlotItem In oPlot.PlotItems
            Dim oSignals As CSignalsBase = TryCast(tItem.oSignals, CSignalsBase)
            If oSignals Is Nothing Then Continue For
            nEntry = -1
            Do While oSignals.GetNextTradeEx(nEntry + 1, nEntry, nExit, nNext, nLast, fEntry, bLong)
                If nEntry >= mnFirstRec AndAlso nEntry <= mnLastRec Then
                    IOTPicture_DrawSignal(If(bLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), moDP.TBO(nEntry), If(bLong, moDP.Low(nEntry), moDP.High(nEntry)))
                End If
            Loop
        Next
    End Sub

    ''' <summary>
    ''' Works on a custom copy of the template, so the kept template stays as it is.
    ''' </summary>
    Private Sub SwitchToCustomIfApplicable()
        If moTemplate.Custom Then Exit Sub
        moTemplate = moTemplate.Clone
        moTemplate.Custom = True
    End Sub

    ''' <summary>
    ''' The template's colors (ARGB) in the device's order (ABGR).
    ''' </summary>
    Private Sub TakeTemplateColors()
        mlColorBackground = CUtility.ReverseColor(moTemplate.ColorBackground)
        mlColorText = CUtility.ReverseColor(moTemplate.ColorText)
        mlColorBarUp = CUtility.ReverseColor(moTemplate.ColorBarUp)
        mlColorBarDown = CUtility.ReverseColor(moTemplate.ColorBarDown)
        mlColorVolume = CUtility.ReverseColor(moTemplate.ColorVolume)
        mlColorFrame = CUtility.ReverseColor(moTemplate.ColorFrame)
        mlColorRTStatsBackground = CUtility.ReverseColor(moTemplate.ColorRTStatsBackground)
        mlColorRTStatsText = mlColorText
        mlColorDataValuesBackground = mlColorBackground
        mlColorDataValuesText = mlColorText
    End Sub

    Private Sub moTemplate_Changed() Handles moTemplate.Changed
        TakeTemplateColors()
        RefreshIfShown("Template")
    End Sub

#End Region

#Region " Scales "

    ''' <summary>
    ''' Lays the areas out on the chart's size and sets their user scales: X the TBO of the bars
    ''' shown (as many as fit, the last at the right date) and a margin of MARGIN_BARS; Y the
    ''' prices, volumes and plotted values of those bars.
    ''' </summary>
    Private Sub MakeScales()
        mfChevronWidth = ChevronAreaWidth()
        Dim fLeft As Single = mfOriginX + mfLeftMargin
        Dim fWidth As Single = Math.Max(1, mfWidth - mfLeftMargin - SCALE_WIDTH - mfChevronWidth)
        Dim fScaleLeft As Single = fLeft + fWidth + mfChevronWidth
        Dim fTop As Single = mfOriginY + STRIP_HEIGHT
        Dim fBodyHeight As Single = Math.Max(1, mfHeight - 2 * STRIP_HEIGHT)
        Dim fShares As Single = VOLUME_PERCENT
        Dim fHeight As Single

        mnNumFullPlots = 0
        For n As Integer = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
            If matPlotInfo(n).bVisible Then
                mnNumFullPlots += 1
                fShares += matPlotInfo(n).fHeightPercent
            End If
        Next n
        SetArea(enuChartArea.enuChartAreaAll, mfOriginX, mfOriginY, mfWidth, mfHeight)
        ' Drawing in the whole chart's scale (DrawScale 0) is in the device's pixels.
        matScales(enuChartArea.enuChartAreaAll).tUserScale = matScales(enuChartArea.enuChartAreaAll).tDevScale
        fHeight = fBodyHeight * Math.Max(0.2F, 1 - fShares)
        SetArea(enuChartArea.enuChartAreaPrice, fLeft, fTop, fWidth, fHeight)
        SetArea(enuChartArea.enuChartAreaChevrons, fLeft + fWidth, fTop, mfChevronWidth, fHeight)
        SetArea(enuChartArea.enuChartAreaPriceScale, fScaleLeft, fTop, SCALE_WIDTH, fHeight)
        fTop += fHeight
        fHeight = fBodyHeight * VOLUME_PERCENT
        SetArea(enuChartArea.enuChartAreaVolume, fLeft, fTop, fWidth, fHeight)
        SetArea(enuChartArea.enuChartAreaVolumeScale, fScaleLeft, fTop, SCALE_WIDTH, fHeight)
        fTop += fHeight
        For n As Integer = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
            fHeight = If(matPlotInfo(n).bVisible, fBodyHeight * matPlotInfo(n).fHeightPercent, 0)
            SetArea(n, fLeft, fTop, fWidth, fHeight)
            SetArea(n + enuPCDChartZone.enuNumPlotAreas, fScaleLeft, fTop, SCALE_WIDTH, fHeight)
            fTop += fHeight
        Next n
        SetArea(enuChartArea.enuChartAreaDates, fLeft, fTop, fWidth, STRIP_HEIGHT)
        SetArea(enuChartArea.enuChartAreaTemplate, mfOriginX, mfOriginY, TEMPLATE_WIDTH, STRIP_HEIGHT)
        SetArea(enuChartArea.enuChartAreaBidAsk, mfOriginX + TEMPLATE_WIDTH, mfOriginY, Math.Max(0, mfWidth - TEMPLATE_WIDTH - 4 * LOCK_WIDTH), STRIP_HEIGHT)
        SetArea(enuChartArea.enuChartAreaLockTimeFrame, mfOriginX + mfWidth - 4 * LOCK_WIDTH, mfOriginY, LOCK_WIDTH, STRIP_HEIGHT)
        SetArea(enuChartArea.enuChartAreaLockSymbol, mfOriginX + mfWidth - 3 * LOCK_WIDTH, mfOriginY, LOCK_WIDTH, STRIP_HEIGHT)
        SetArea(enuChartArea.enuChartAreaLockAutoScale, mfOriginX + mfWidth - 2 * LOCK_WIDTH, mfOriginY, LOCK_WIDTH, STRIP_HEIGHT)
        SetArea(enuChartArea.enuChartAreaLockGroup, mfOriginX + mfWidth - LOCK_WIDTH, mfOriginY, LOCK_WIDTH, STRIP_HEIGHT)
        If moDP Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub

        mnLastRec = moDP.NumRec - 1
        If mdRightDate <> Date.MinValue Then mnLastRec = Math.Max(0, Math.Min(mnLastRec, moDP.FindRecordByDate(mdRightDate)))
        mnFirstRec = Math.Max(0, mnLastRec - If(mnNumRec > 0, mnNumRec, Math.Max(1, CInt(Fix(fWidth / BAR_SPACING)) - MARGIN_BARS)) + 1)
        mdRightDate = moDP.Date(mnLastRec)
        mlTBOLeftDate = moDP.TBO(mnFirstRec)
        mlTBORightDate = moDP.TBO(mnLastRec)

        Dim fLow As Single = Single.MaxValue, fHigh As Single = Single.MinValue, fVolume As Single
        For j As Integer = mnFirstRec To mnLastRec
            fLow = Math.Min(fLow, moDP.Low(j))
            fHigh = Math.Max(fHigh, moDP.High(j))
            fVolume = Math.Max(fVolume, moDP.Volume(j))
        Next j
        If Not mbLockAutoScale Then SetUserScale(enuChartArea.enuChartAreaPrice, fLow, fHigh)
        matScales(enuChartArea.enuChartAreaPrice).bLogScale = mbLogScale
        matScales(enuChartArea.enuChartAreaChevrons).tUserScale = matScales(enuChartArea.enuChartAreaPrice).tUserScale
        matScales(enuChartArea.enuChartAreaChevrons).bLogScale = mbLogScale
        SetUserScale(enuChartArea.enuChartAreaVolume, 0, fVolume)
        SetUserScale(enuChartArea.enuChartAreaDates, 0, 1)
        CollectPlotRanges()
    End Sub

    ''' <summary>
    ''' The device scale of an area of the given rectangle (left, top, width, height in pixels):
    ''' its origin is the lower left corner and its height negative, as Y grows upward. The user
    ''' scale starts as the unit square.
    ''' </summary>
    Private Sub SetArea(ByVal nArea As Integer, ByVal fLeft As Single, ByVal fTop As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        With matScales(nArea)
            .tDevScale = New tScale With {.fOriginX = fLeft, .fOriginY = fTop + fHeight, .fWidth = fWidth, .fHeight = -fHeight}
            .tUserScale = New tScale With {.fOriginX = 0, .fOriginY = 0, .fWidth = 1, .fHeight = 1}
            .bUsed = fHeight > 0
            .bUseThisScale = True
        End With
    End Sub

    ''' <summary>
    ''' The area's user scale: the TBO of the bars shown and the margin across, fLow to fHigh up
    ''' with 5% more above and below (a range of 1 around a single value).
    ''' </summary>
    Private Sub SetUserScale(ByVal nArea As Integer, ByVal fLow As Single, ByVal fHigh As Single)
        Dim fPad As Single = (fHigh - fLow) * 0.05F

        If fHigh <= fLow Then fPad = Math.Max(0.5F, Math.Abs(fHigh) * 0.05F)
        matScales(nArea).tUserScale = New tScale With {.fOriginX = mlTBOLeftDate - 0.5F, .fWidth = mlTBORightDate - mlTBOLeftDate + 1 + MARGIN_BARS, .fOriginY = fLow - fPad, .fHeight = fHigh - fLow + 2 * fPad}
    End Sub

    ''' <summary>
    ''' Lets the plots of the full plots plot without drawing and sets each full plot's scale to
    ''' the values plotted for the bars shown.
    ''' </summary>
    Private Sub CollectPlotRanges()
        Dim afLow(enuChartArea.enuNumChartAreas - 1) As Single
        Dim afHigh(enuChartArea.enuNumChartAreas - 1) As Single

        For n As Integer = 0 To afLow.Length - 1
            afLow(n) = Single.MaxValue
            afHigh(n) = Single.MinValue
        Next n
        For Each oSystemPlot As IOTSystemPlotEx In mcolPlots
            Dim oPlot As CSystemPlotBase = TryCast(oSystemPlot, CSystemPlotBase)
            If oPlot Is Nothing OrElse oSystemPlot.PlotArea < enuPCDChartZone.enuChartZonePlot1 Then Continue For
            oSystemPlot.Terminate(True)
            oSystemPlot.DP = moDP
            oSystemPlot.DisablePlotting = True
            PlotPlotObject(oSystemPlot)
            oSystemPlot.DisablePlotting = False
            For Each tItem As CSystemPlotBase.TypePlotItem In oPlot.PlotItems
                If tItem.nZone < enuPCDChartZone.enuChartZonePlot1 OrElse tItem.nZone > enuPCDChartZone.enuChartZonePlot16 Then Continue For
                For j As Integer = 0 To tItem.afY.Length - 1
                    Dim fY As Single = tItem.afY(j)
                    If j < tItem.afX.Length AndAlso (tItem.afX(j) < mnFirstRec OrElse tItem.afX(j) > mnLastRec) Then Continue For
                    If Single.IsNaN(fY) OrElse fY <= FLT_FLOOR OrElse fY >= FLT_CEIL Then Continue For
                    afLow(tItem.nZone) = Math.Min(afLow(tItem.nZone), fY)
                    afHigh(tItem.nZone) = Math.Max(afHigh(tItem.nZone), fY)
                Next j
            Next
        Next
        For n As Integer = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
            If afLow(n) > afHigh(n) Then
                SetUserScale(n, 0, 1)
            Else
                SetUserScale(n, afLow(n), afHigh(n))
            End If
        Next n
    End Sub

    ''' <summary>
    ''' Turns (fX, fY) of area nArea's user scale into its device's pixels, or back.
    ''' </summary>
    Private Sub ConvertCoordinates(ByVal nArea As Integer, ByVal bUserToDev As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXOut As Single, ByRef fYOut As Single)
        With matScales(nArea)
            If bUserToDev Then
                CUtility.ScaleCoordinates(.tUserScale, .bLogScale, .tDevScale, False, fX, fY, fXOut, fYOut)
            Else
                CUtility.ScaleCoordinates(.tDevScale, False, .tUserScale, .bLogScale, fX, fY, fXOut, fYOut)
            End If
        End With
    End Sub

    ''' <summary>
    ''' A device scale as a screen rectangle: origin at the upper left, width and height positive.
    ''' </summary>
    Private Sub MakeScreenScale(ByRef tScale As tScale)
        If tScale.fWidth < 0 Then
            tScale.fOriginX += tScale.fWidth
            tScale.fWidth = -tScale.fWidth
        End If
        If tScale.fHeight < 0 Then
            tScale.fOriginY += tScale.fHeight
            tScale.fHeight = -tScale.fHeight
        End If
    End Sub

    Private Sub GetAreaCoordinates(ByVal nArea As Integer, ByRef fX1 As Single, ByRef fY1 As Single, ByRef fX2 As Single, ByRef fY2 As Single)
        Dim tArea As tScale = matScales(nArea).tDevScale

        MakeScreenScale(tArea)
        fX1 = tArea.fOriginX
        fY1 = tArea.fOriginY
        fX2 = tArea.fOriginX + tArea.fWidth
        fY2 = tArea.fOriginY + tArea.fHeight
    End Sub

    Private Overloads Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single) As Boolean
        Return WithinArea(nScale, fX, fY, True)
    End Function

    ''' <summary>
    ''' True when the device point lies in the area (on its border too with bIncludeBorder);
    ''' enuChartAreaFullPlot takes in every full plot shown.
    ''' </summary>
    Private Overloads Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean Implements IOTPicture.WithinArea
        Dim fX1, fY1, fX2, fY2 As Single

        If nScale = enuChartArea.enuChartAreaFullPlot Then Return FullPlotAt(fX, fY) >= 0
        If Not matScales(nScale).bUsed Then Return False
        GetAreaCoordinates(nScale, fX1, fY1, fX2, fY2)
        If bIncludeBorder Then Return fX >= fX1 AndAlso fX <= fX2 AndAlso fY >= fY1 AndAlso fY <= fY2
        Return fX > fX1 AndAlso fX < fX2 AndAlso fY > fY1 AndAlso fY < fY2
    End Function

    ''' <summary>
    ''' The full plot shown at the device point; -1 when there is none.
    ''' </summary>
    Private Function FullPlotAt(ByVal fX As Single, ByVal fY As Single) As Integer
        For n As Integer = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
            If matPlotInfo(n).bVisible AndAlso WithinArea(n, fX, fY, True) Then Return n
        Next n
        Return -1
    End Function

    Private Function DetermineFullPlotCrosshair() As Single
        Dim fTBO, fValue As Single

        ConvertCoordinates(FullPlotAt(mfCrosshairsX, mfCrosshairsY), False, mfCrosshairsX, mfCrosshairsY, fTBO, fValue)
        Return fValue
    End Function

    ''' <summary>
    ''' The margin right of the right date, in TBO (negative: the bound lies past the date).
    ''' </summary>
    Private Function DateOffsetPixelToTBO() As Integer
        Return -MARGIN_BARS
    End Function

    ''' <summary>
    ''' Where the coordinates of the draw scale are the device's, the area is that of the graph
    ''' drawing.
    ''' </summary>
    Private Function DrawArea() As Integer
        Return If(mlDrawScale = enuChartArea.enuChartAreaZMin, mlGraphScale, mlDrawScale)
    End Function

    Private Sub ToDevice(ByVal fX As Single, ByVal fY As Single, ByRef fDevX As Single, ByRef fDevY As Single)
        If mlDrawScale = enuChartArea.enuChartAreaZMin Then
            fDevX = fX
            fDevY = fY
        Else
            ConvertCoordinates(mlDrawScale, True, fX, fY, fDevX, fDevY)
        End If
    End Sub

#End Region

#Region " Drawing "

    Private Sub SetDirty(ByVal sReason As String) Implements INSChart.SetDirty
        mbDirty = True
        mbDirtyGraphs = True
    End Sub

    Private Sub RefreshIfShown(ByVal sReason As String)
        SetDirty(sReason)
        If Not moPicture Is Nothing Then IOTPicture_Refresh()
    End Sub

    ''' <summary>
    ''' Draws the chart (when it changed) and its graphs into their buffers and puts the chart's
    ''' buffers on the device; the graphs' buffer is left for the caller to draw.
    ''' </summary>
    Private Sub DrawGraphs()
        Dim tArea As tScale

        If moPicture Is Nothing Then Exit Sub
        If mbDirty Then RenderChart()
        moPicture.DrawBuffer(mlChartBuffer)
        moPicture.DrawBuffer(mlLocksBuffer)
        moPicture.DrawBuffer(mlBidAskBuffer)
        moPicture.ClearBuffer(mlGraphBuffer)
        moPicture.EnableBuffer(mlGraphBuffer, True, enuChartArea.enuChartAreaPrice)
        For Each oGraph As IOTGraph In mcolGraphs
            mlGraphScale = oGraph.GraphScale
            mlDrawScale = mlGraphScale
            tArea = matScales(mlGraphScale).tDevScale
            MakeScreenScale(tArea)
            oGraph.Draw(tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight, mnFirstRec, mnLastRec)
        Next
        DrawTradePlanBuffers()
        mlDrawScale = enuChartArea.enuChartAreaPrice
        mbDirtyGraphs = False
    End Sub

#Region " Trade plans "

    ''' <summary>
    ''' The width the broker manager's trade plans need for their chevrons on this chart; 0 without
    ''' a broker manager or data.
    ''' </summary>
    Private Function ChevronAreaWidth() As Single
        If goBrokerManager Is Nothing OrElse moPicture Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec = 0 Then Return 0
        Return goBrokerManager.ChevronAreaWidth(msChartID, Me, moDP)
    End Function

    ''' <summary>
    ''' The broker manager draws the trade plans of the chart's symbol (chevrons, stops, option
    ''' curves) into its buffers, through the chart's trade plan plot; IOTPicture_Refresh shows them
    ''' after the graphs.
    ''' </summary>
    Private Sub DrawTradePlanBuffers()
        If goBrokerManager Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub
        If moTradePlanPlot Is Nothing Then moTradePlanPlot = SetupSystemPlot(Nothing, "", "", enuPlotType.enuPlotTypeTradePlans, "DrawTradePlan", enuPCDChartZone.enuChartZonePricePlot)
        goBrokerManager.DrawIntoBuffers(moDP, CType(moTradePlanPlot, CSystemPlotBase), msChartID)
    End Sub

    ''' <summary>
    ''' Hands a mouse event to the broker manager's trade plans first (drags and clicks on the
    ''' chevrons); True when they took it, and the chart is drawn again to show it.
    ''' </summary>
    Private Function TradePlanMouse(ByVal nEvent As Integer, ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
        Dim bTaken As Boolean

        If goBrokerManager Is Nothing OrElse moDP Is Nothing Then Return False
        Dim tArea As tScale = matScales(enuChartArea.enuChartAreaPrice).tDevScale
        MakeScreenScale(tArea)
        Select Case nEvent
            Case 0
                bTaken = goBrokerManager.MouseDown(nButton, nShift, fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight, msChartID)
            Case 1
                bTaken = goBrokerManager.MouseMove(nButton, nShift, fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight, msChartID)
            Case Else
                bTaken = goBrokerManager.MouseUp(nButton, nShift, fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight, msChartID)
        End Select
        If bTaken Then RefreshIfShown("TradePlanMouse")
        Return bTaken
    End Function

#End Region

    Private Sub GraphChanged(ByVal oGraph As IOTGraph)
        mbDirtyGraphs = True
        If moPicture Is Nothing Then Exit Sub
        DrawGraphs()
        moPicture.DrawBuffer(mlGraphBuffer)
        moPicture.Refresh()
    End Sub

    Private Sub GraphActivate(ByVal oGraph As IOTGraph)
        moSelectedGraph = oGraph
        If Not oGraph Is Nothing Then oGraph.Selected = True
    End Sub

    Private Sub GraphDeActivate()
        If Not moSelectedGraph Is Nothing Then moSelectedGraph.Selected = False
        moSelectedGraph = Nothing
    End Sub

    ''' <summary>
    ''' The chart buffer: background, bars, volume, scales, dates, frames and plots; then the
    ''' real-time stats and the locks in theirs.
    ''' </summary>
    Private Sub RenderChart()
        Dim sNativeInfo As String = String.Empty
        Try
            ' A trade plan made or closed since the last layout changes the chevrons' strip.
            If ChevronAreaWidth() <> mfChevronWidth Then MakeScales()
            Dim tArea As tScale = matScales(enuChartArea.enuChartAreaAll).tDevScale
            MakeScreenScale(tArea)
            moPicture.ClearBuffer(mlChartBuffer)
            moPicture.EnableBuffer(mlChartBuffer, True, enuChartArea.enuChartAreaAll)
            moPicture.Line(38, tArea.fOriginX, tArea.fOriginY, tArea.fOriginX + tArea.fWidth, tArea.fOriginY + tArea.fHeight, mlColorBackground)
            If Not moDP Is Nothing AndAlso moDP.NumRec > 0 Then
                DrawBars()
                DrawScaleLabels(enuChartArea.enuChartAreaPrice)
                DrawScaleLabels(enuChartArea.enuChartAreaVolume)
                For n As Integer = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
                    If matPlotInfo(n).bVisible Then DrawScaleLabels(n)
                Next n
                DrawDates()
                FollowPatternsSwitch()
                For Each oPlot As IOTSystemPlotEx In mcolPlots
                    oPlot.Terminate(True)
                    oPlot.DP = moDP
                    mnLineStyle = enuLineStyle.enuLineStyleSolid
                    mnLineWidth = 1
                    PlotPlotObject(oPlot)
                    DrawPlotSignals(oPlot)
                Next
                mnLineWidth = 1
                mlDrawScale = enuChartArea.enuChartAreaPrice
            End If
            DrawRTStats()
            DrawLocks()
            mbDirty = False
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The pattern plot follows the pattern manager's switch (View > Patterns feature): set up
    ''' while patterns are enabled (plotted with the others, from the chart's analysis), taken off
    ''' while they are not.
    ''' </summary>
    Private Sub FollowPatternsSwitch()
        Dim oPlot As IOTSystemPlotEx = FindExistingPlot(enuPlotType.enuPlotTypePatterns)

        If VTPatternEngine70.goPatternMgr.PatternsEnabled Then
            DrawPatterns(False, False)
        ElseIf Not oPlot Is Nothing Then
            IOTGraphManager_DeleteSystemPlot(oPlot)
        End If
    End Sub

    ''' <summary>
    ''' The bars shown: a line from low to high with the open left and the close right of it,
    ''' in the up color when the close is not under the open; and under them the volume.
    ''' </summary>
    Private Sub DrawBars()
        Dim fX, fX1, fX2, fY1, fY2, fYOpen, fYClose, fY0 As Single
        Dim nColor As Integer

        For j As Integer = mnFirstRec To mnLastRec
            nColor = If(moDP.Close(j) >= moDP.Open(j), mlColorBarUp, mlColorBarDown)
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, moDP.TBO(j) - 0.35F, moDP.Open(j), fX1, fYOpen)
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, moDP.TBO(j) + 0.35F, moDP.Close(j), fX2, fYClose)
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, moDP.TBO(j), moDP.High(j), fX, fY1)
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, moDP.TBO(j), moDP.Low(j), fX, fY2)
            moPicture.Line(0, fX, fY1, fX, fY2, nColor)
            moPicture.Line(0, fX1, fYOpen, fX, fYOpen, nColor)
            moPicture.Line(0, fX, fYClose, fX2, fYClose, nColor)
            ConvertCoordinates(enuChartArea.enuChartAreaVolume, True, moDP.TBO(j) - 0.35F, 0, fX1, fY0)
            ConvertCoordinates(enuChartArea.enuChartAreaVolume, True, moDP.TBO(j) + 0.35F, moDP.Volume(j), fX2, fY1)
            moPicture.Line(38, fX1, fY1, fX2, fY0, mlColorVolume)
        Next j
    End Sub

    ''' <summary>
    ''' The area's frame and, on its scale, its values at round steps, two lines of text or more
    ''' apart.
    ''' </summary>
    Private Sub DrawScaleLabels(ByVal nArea As Integer)
        Dim nScaleArea As Integer = nArea + If(nArea < enuPCDChartZone.enuChartZonePlot1, 1, enuPCDChartZone.enuNumPlotAreas)
        Dim fX1, fY1, fX2, fY2, fX, fY As Single
        Dim fTextHeight As Single = moPicture.TextHeight("0")

        GetAreaCoordinates(nArea, fX1, fY1, fX2, fY2)
        Dim fScaleX As Single = matScales(nScaleArea).tDevScale.fOriginX
        moPicture.Line(22, fX1, fY1, fX2, fY2, mlColorFrame)
        If Not String.IsNullOrEmpty(matPlotInfo(nArea).sCaption) Then moPicture.Text(matPlotInfo(nArea).sCaption, fX1 + 4, fY1 + 2, 0, 0, mlColorText, moFont, enuTextFormat.enuTextFormatNoPrefix)
        With matScales(nArea).tUserScale
            Dim fRawStep As Double = .fHeight / Math.Max(1, Math.Floor((fY2 - fY1) / (2 * fTextHeight)))
            Dim fStep As Double = 10 ^ Math.Floor(Math.Log10(Math.Max(fRawStep, 1.0E-30)))
            If fRawStep > 5 * fStep Then
                fStep *= 10
            ElseIf fRawStep > 2 * fStep Then
                fStep *= 5
            ElseIf fRawStep > fStep Then
                fStep *= 2
            End If
            For fValue As Double = Math.Ceiling(.fOriginY / fStep) * fStep To .fOriginY + .fHeight Step fStep
                ConvertCoordinates(nArea, True, .fOriginX, CSng(fValue), fX, fY)
                moPicture.Line(0, fScaleX, fY, fScaleX + 3, fY, mlColorFrame)
                moPicture.Text(If(nArea = enuChartArea.enuChartAreaVolume, FormatVolume(CSng(fValue)), If(nArea = enuChartArea.enuChartAreaPrice, FormatPrice(CSng(fValue)), FormatNumberEx(CSng(fValue)))), fScaleX + 5, fY - fTextHeight / 2, SCALE_WIDTH - 5, fTextHeight, mlColorText, moFont, enuTextFormat.enuTextFormatNoPrefix)
            Next fValue
        End With
        If nArea = enuChartArea.enuChartAreaPrice AndAlso Not moDP Is Nothing Then moPicture.Text(moDP.Symbol, fX1 + 4, fY1 + 2, 0, 0, mlColorText, moFont, enuTextFormat.enuTextFormatNoPrefix)
    End Sub

    ''' <summary>
    ''' The dates under the bars, as many as fit side by side.
    ''' </summary>
    Private Sub DrawDates()
        Dim fX1, fY1, fX2, fY2, fX, fY As Single
        Dim fTextWidth As Single = moPicture.TextWidth(FormatDate(moDP.Date(mnLastRec), mnPeriodicity, mnCompression)) + 12
        Dim nStep As Integer

        GetAreaCoordinates(enuChartArea.enuChartAreaDates, fX1, fY1, fX2, fY2)
        nStep = Math.Max(1, CInt(Math.Ceiling(fTextWidth / Math.Max(1, (fX2 - fX1) / matScales(enuChartArea.enuChartAreaPrice).tUserScale.fWidth))))
        For j As Integer = mnLastRec To mnFirstRec Step -nStep
            ConvertCoordinates(enuChartArea.enuChartAreaDates, True, moDP.TBO(j), 1, fX, fY)
            moPicture.Line(0, fX, fY1, fX, fY1 + 3, mlColorFrame)
            If fX - fTextWidth / 2 >= fX1 Then moPicture.Text(FormatDate(moDP.Date(j), mnPeriodicity, mnCompression), fX - fTextWidth / 2 + 6, fY1 + 3, fTextWidth, fY2 - fY1 - 3, mlColorText, moFont, enuTextFormat.enuTextFormatNoPrefix)
        Next j
    End Sub

    ''' <summary>
    ''' Draws sText at the user point (fX, fY) of the area, fOffsetX and fOffsetY pixels further.
    ''' </summary>
    Private Sub RenderText(ByVal nArea As Integer, ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal lColor As Integer, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal nFormat As enuTextFormat)
        Dim fDevX, fDevY As Single

        ConvertCoordinates(nArea, True, fX, fY, fDevX, fDevY)
        moPicture.Text(sText, fDevX + fOffsetX * mfOnePixelSizeX, fDevY + fOffsetY * mfOnePixelSizeY, moPicture.TextWidth(sText), moPicture.TextHeight(sText), lColor, moFont, nFormat)
    End Sub

    ''' <summary>
    ''' The crosshairs through the device point (mfCrosshairsX, mfCrosshairsY): a vertical line
    ''' over the chart's plots, a horizontal one over the area of the point.
    ''' </summary>
    Private Sub PlotCrosshairs(ByVal bShow As Boolean, ByRef bRefresh As Boolean, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single)
        Dim fLeft, fTop, fRight, fBottom, fDummy As Single

        If Not bShow Then Exit Sub
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fDummy)
        GetAreaCoordinates(enuChartArea.enuChartAreaDates, fDummy, fBottom, fDummy, fDummy)
        moPicture.Line(0, mfCrosshairsX, fTop, mfCrosshairsX, fBottom, mlColorFrame Or mlEXITCOLOR)
        moPicture.Line(0, fLeft, mfCrosshairsY, fRight, mfCrosshairsY, mlColorFrame Or mlEXITCOLOR)
        bRefresh = True
    End Sub

    ''' <summary>
    ''' Clips the device segment to the area (its right edge at most fRightX, where that lies in
    ''' the area); False when nothing of it is left.
    ''' </summary>
    Private Function ClipLine(ByVal bAllowMargin As Boolean, ByVal fRightX As Single, ByRef fX1 As Single, ByRef fY1 As Single, ByRef fX2 As Single, ByRef fY2 As Single, ByVal nArea As Integer) As Boolean
        Dim fLeft, fTop, fRight, fBottom As Single
        Dim fT0 As Single = 0, fT1 As Single = 1
        Dim fDX As Single = fX2 - fX1, fDY As Single = fY2 - fY1

        If Not mbUseClip Then Return True
        GetAreaCoordinates(nArea, fLeft, fTop, fRight, fBottom)
        If fRightX > fLeft AndAlso fRightX < fRight Then fRight = fRightX
        Dim afP() As Single = {-fDX, fDX, -fDY, fDY}
        Dim afQ() As Single = {fX1 - fLeft, fRight - fX1, fY1 - fTop, fBottom - fY1}
        For i As Integer = 0 To 3
            If afP(i) = 0 Then
                If afQ(i) < 0 Then Return False
            ElseIf afP(i) < 0 Then
                fT0 = Math.Max(fT0, afQ(i) / afP(i))
            Else
                fT1 = Math.Min(fT1, afQ(i) / afP(i))
            End If
        Next i
        If fT0 > fT1 Then Return False
        fX2 = fX1 + fT1 * fDX
        fY2 = fY1 + fT1 * fDY
        fX1 += fT0 * fDX
        fY1 += fT0 * fDY
        Return True
    End Function

    ''' <summary>
    ''' True when the arc's box (device) reaches into the area.
    ''' </summary>
    Private Function ClipArc(ByVal fSweepAngle As Single, ByVal fStartAngle As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal nArea As Integer, ByVal bZeroDegreeAngle As Boolean, ByVal bMaxAngle As Boolean, ByVal lColor As Integer) As Boolean
        Dim fLeft, fTop, fRight, fBottom As Single

        GetAreaCoordinates(nArea, fLeft, fTop, fRight, fBottom)
        Return Math.Max(fX1, fX2) >= fLeft AndAlso Math.Min(fX1, fX2) <= fRight AndAlso Math.Max(fY1, fY2) >= fTop AndAlso Math.Min(fY1, fY2) <= fBottom
    End Function

    ''' <summary>
    ''' The distance of the point (fX, fY) from the line through (fX1, fY1) and (fX2, fY2).
    ''' </summary>
    Private Shared Function DistPointToLine(ByVal fX As Single, ByVal fY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Single
        Dim fLength As Double = Math.Sqrt((fX2 - fX1) ^ 2 + (fY2 - fY1) ^ 2)

        If fLength = 0 Then Return CSng(Math.Sqrt((fX - fX1) ^ 2 + (fY - fY1) ^ 2))
        Return CSng(Math.Abs((fX2 - fX1) * (fY1 - fY) - (fX1 - fX) * (fY2 - fY1)) / fLength)
    End Function

#End Region

#Region " Formats "

    Private Function FormatDate(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        If nPeriodicity <= enuPeriodicity.enuPeriodMinutes Then Return dDate.ToString("g")
        Return dDate.ToString("d")
    End Function

    ''' <summary>
    ''' The price with as many decimals as the symbol's tick size has (two without data).
    ''' </summary>
    Private Function FormatPrice(ByVal fPrice As Single) As String
        Dim nDecimals As Integer = 2

        If Not moDP Is Nothing AndAlso moDP.TickSize > 0 Then nDecimals = Math.Max(0, Math.Min(6, CInt(Math.Ceiling(-Math.Log10(moDP.TickSize) - 0.0001))))
        Return fPrice.ToString("F" & nDecimals)
    End Function

    Private Function FormatVolume(ByVal fVolume As Single) As String
        Return CUtility.FormatVolume(fVolume)
    End Function

    Private Function FormatNumberEx(ByVal fValue As Single) As String
        Return fValue.ToString("0.####")
    End Function

    Private Function LockSymbolText(ByVal bShort As Boolean) As String
        If mbLockSymbol AndAlso Not moDP Is Nothing Then Return moDP.Symbol
        Return If(bShort, TL("Sy"), TL("Symbol"))
    End Function

    ''' <summary>
    ''' The symbol lock: a locked chart keeps its symbol when a chart window linked to it changes
    ''' symbol (frmChart.ChangeSymbol); its lock button shows the symbol.
    ''' </summary>
    Public Property LockSymbol() As Boolean
        Get
            Return mbLockSymbol
        End Get
        Set(ByVal Value As Boolean)
            mbLockSymbol = Value
            SetDirty("LockSymbol")
        End Set
    End Property

    ''' <summary>
    ''' Pages the bars shown by nPages screens of as many bars as are shown, back (negative) or
    ''' forward, within the first and the last bar; the scales follow. Paged to the last bar, the
    ''' chart follows new bars again.
    ''' </summary>
    Private Sub PageBars(ByVal nPages As Integer)
        If moDP Is Nothing OrElse mnLastRec < 0 Then Exit Sub
        Dim nBars As Integer = mnLastRec - mnFirstRec + 1
        Dim nRec As Integer = Math.Min(moDP.NumRec - 1, Math.Max(nBars - 1, mnLastRec + nPages * nBars))

        INSChart_RightDate = If(nRec = moDP.NumRec - 1, Date.MinValue, moDP.Date(nRec))
    End Sub

#End Region


#Region " INSChart "

    ''' <summary>
    ''' The number of bars shown; 0 shows as many as fit.
    ''' </summary>
    Private Property INSChart_NumRec() As Integer Implements INSChart.NumRec
        Get
            Return If(mnNumRec > 0, mnNumRec, mnLastRec - mnFirstRec + 1)
        End Get
        Set(ByVal Value As Integer)
            mnNumRec = Value
            MakeScales()
            SetDirty("NumRec")
        End Set
    End Property

    ''' <summary>
    ''' The date of the last bar shown.
    ''' </summary>
    Private Property INSChart_RightDate() As Date Implements INSChart.RightDate
        Get
            If moDP Is Nothing OrElse mnLastRec < 0 Then Return mdRightDate
            Return moDP.Date(mnLastRec)
        End Get
        Set(ByVal Value As Date)
            mdRightDate = Value
            MakeScales()
            SetDirty("RightDate")
        End Set
    End Property

    Private Property INSChart_BTStartDate() As Date Implements INSChart.BTStartDate
        Get
            Return mdBTStartDate
        End Get
        Set(ByVal Value As Date)
            mdBTStartDate = Value
        End Set
    End Property

    Private Property INSChart_BTEndDate() As Date Implements INSChart.BTEndDate
        Get
            Return mdBTEndDate
        End Get
        Set(ByVal Value As Date)
            mdBTEndDate = Value
        End Set
    End Property

    Private ReadOnly Property INSChart_DP() As IOTDP Implements INSChart.DP
        Get
            Return moDP
        End Get
    End Property

    ''' <summary>
    ''' The symbol's DP of another timeframe, from its real-time data; Nothing without them.
    ''' </summary>
    Private ReadOnly Property INSChart_DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements INSChart.DPEx
        Get
            If Not moRTData Is Nothing Then Return moRTData.DP(nPeriodicity, nCompression)
            If nPeriodicity = mnPeriodicity AndAlso nCompression = mnCompression Then Return moDP
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Shows the symbol's bars of another timeframe, when its real-time data hold them.
    ''' </summary>
    Private Sub INSChart_PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSChart.PeriodicityCompression
        If moRTData Is Nothing OrElse moRTData.DP(nPeriodicity, nCompression) Is Nothing Then Exit Sub
        SetData(moRTData.DP(nPeriodicity, nCompression), moRTData)
    End Sub

    Private Sub INSChart_SetMenuEvent(ByVal oEvent As INSChartMenuEvents) Implements INSChart.SetMenuEvent
        moMenuEvent = oEvent
    End Sub

    ''' <summary>
    ''' True when the price scale follows the bars shown.
    ''' </summary>
    Private Property INSChart_AutoScale() As Boolean Implements INSChart.AutoScale
        Get
            Return Not mbLockAutoScale
        End Get
        Set(ByVal Value As Boolean)
            mbLockAutoScale = Not Value
        End Set
    End Property

    Private Property INSChart_AutoScaleLockVisible() As Boolean Implements INSChart.AutoScaleLockVisible
        Get
            Return mbLockAutoScaleVisible
        End Get
        Set(ByVal Value As Boolean)
            mbLockAutoScaleVisible = Value
        End Set
    End Property

    Private Property INSChart_Template() As Object Implements INSChart.Template
        Get
            Return moTemplate
        End Get
        Set(ByVal Value As Object)
            moTemplate = CType(Value, CChartTemplate)
            TakeTemplateColors()
            SetDirty("Template")
        End Set
    End Property

    Private ReadOnly Property INSChart_ChartHandle() As Integer Implements INSChart.ChartHandle
        Get
            If moPicture Is Nothing Then Return 0
            Return moPicture.hWnd
        End Get
    End Property

#End Region

#Region " IOTPicture "

    ''' <summary>
    ''' A line (nFlags 0) or a box (22 framed, 38 filled) in user units of the draw scale,
    ''' clipped to its area; a line ends at the right date.
    ''' </summary>
    Private Sub IOTPicture_Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.Line
        DrawUserLine(False, nFlags, fX1, fY1, fX2, fY2, lColor)
    End Sub

    ''' <summary>
    ''' As Line; a line may run into the margin right of the right date.
    ''' </summary>
    Private Sub IOTPicture_LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.LineIntoMargin
        DrawUserLine(True, nFlags, fX1, fY1, fX2, fY2, lColor)
    End Sub

    Private Sub DrawUserLine(ByVal bAllowMargin As Boolean, ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
        Dim nArea As Integer = DrawArea()

        ToDevice(fX1, fY1, fX1, fY1)
        ToDevice(fX2, fY2, fX2, fY2)
        If nFlags <> 0 Then
            ValidateCoordinates(nArea, fX1, fY1)
            ValidateCoordinates(nArea, fX2, fY2)
            moPicture.Line(nFlags, fX1, fY1, fX2, fY2, lColor Or mlEXITCOLOR)
        ElseIf mnLineWidth > 1 Then
            DrawLineWidth(bAllowMargin, fX1, fY1, fX2, fY2, lColor Or mlEXITCOLOR, nArea, mnLineStyle)
        Else
            DrawClipLine(bAllowMargin, fX1, fY1, fX2, fY2, lColor Or mlEXITCOLOR, nArea, mnLineStyle)
        End If
    End Sub

    Private Function IOTPicture_CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Integer Implements IOTPicture.CreateBuffer
        Return moPicture.CreateBuffer(oGraph, lZOrder, sDescription)
    End Function

    Private Sub IOTPicture_DestroyBuffer(ByVal lHandle As Integer) Implements IOTPicture.DestroyBuffer
        moPicture.DestroyBuffer(lHandle)
    End Sub

    Private Sub IOTPicture_EnableBuffer(ByVal lHandle As Integer, ByVal bEnable As Boolean, ByVal lScale As Integer) Implements IOTPicture.EnableBuffer
        moPicture.EnableBuffer(lHandle, bEnable, lScale)
    End Sub

    Private Sub IOTPicture_ClearBuffer(ByVal lHandle As Integer) Implements IOTPicture.ClearBuffer
        moPicture.ClearBuffer(lHandle)
    End Sub

    Private Sub IOTPicture_DrawBuffer(ByVal lHandle As Integer) Implements IOTPicture.DrawBuffer
        moPicture.DrawBuffer(lHandle)
    End Sub

    Private Sub IOTPicture_DrawBufferEx(ByVal lHandle As Integer, ByVal lDrawStartVertex As Integer, ByVal lDrawNumVertices As Integer, ByVal lDrawStartLine As Integer, ByVal lDrawNumLines As Integer) Implements IOTPicture.DrawBufferEx
        moPicture.DrawBufferEx(lHandle, lDrawStartVertex, lDrawNumVertices, lDrawStartLine, lDrawNumLines)
    End Sub

    Private Sub IOTPicture_DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object) Implements IOTPicture.DrawBitmap
        ToDevice(fX, fY, fX, fY)
        moPicture.DrawBitmap(oPicture, fX, fY, Width, Height, TransparentColor)
    End Sub

    ''' <summary>
    ''' A scale of the zone's area with the user rectangle given; DestroyScale lets it go.
    ''' </summary>
    Private Function IOTPicture_CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer Implements IOTPicture.CreateScale
        Dim tDev As tScale = matScales(IOTPicture_GetScale(nGraphZone)).tDevScale
        Return NewScale(False, tDev, New tScale With {.fOriginX = fOriX, .fOriginY = fOriY, .fWidth = fExtX, .fHeight = fExtY})
    End Function

    Private Function IOTPicture_CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScale
        Return IOTPicture_CreateUserDevScaleEx(False, fDevX, fDevY, fDevWidth, fDevHeight, fUserX, fUserY, fUserWidth, fUserHeight)
    End Function

    Private Function IOTPicture_CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScaleEx
        Return NewScale(bLog, New tScale With {.fOriginX = fDevX, .fOriginY = fDevY, .fWidth = fDevWidth, .fHeight = fDevHeight}, New tScale With {.fOriginX = fUserX, .fOriginY = fUserY, .fWidth = fUserWidth, .fHeight = fUserHeight})
    End Function

    ''' <summary>
    ''' A scale whose user units are the whole chart's pixels.
    ''' </summary>
    Private Function IOTPicture_Create3DIdentityScale() As Integer Implements IOTPicture.Create3DIdentityScale
        Dim tDev As tScale = matScales(enuChartArea.enuChartAreaAll).tDevScale
        Return NewScale(False, tDev, tDev)
    End Function

    Private Function NewScale(ByVal bLog As Boolean, ByVal tDev As tScale, ByVal tUser As tScale) As Integer
        Dim nScale As Integer = enuChartArea.enuNumChartAreas

        Do While nScale < matScales.Length AndAlso matScales(nScale).bUsed
            nScale += 1
        Loop
        If nScale = matScales.Length Then ReDim Preserve matScales(nScale)
        matScales(nScale) = New TypeUserScale With {.tDevScale = tDev, .tUserScale = tUser, .bLogScale = bLog, .bUsed = True}
        Return nScale
    End Function

    Private Sub IOTPicture_DestroyScale(ByVal nScale As Integer) Implements IOTPicture.DestroyScale
        If nScale >= enuChartArea.enuNumChartAreas AndAlso nScale < matScales.Length Then matScales(nScale).bUsed = False
    End Sub

    ''' <summary>
    ''' The zone's area takes the user scale of scale nFromScale.
    ''' </summary>
    Private Function IOTPicture_SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean Implements IOTPicture.SetChartAreaUserScaleFrom
        With matScales(IOTPicture_GetScale(nGraphZone))
            .tUserScale = matScales(nFromScale).tUserScale
            .bLogScale = matScales(nFromScale).bLogScale
        End With
        Return True
    End Function

    Private Sub IOTPicture_GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single) Implements IOTPicture.GetScaleInfo
        Dim tScale As tScale = If(bUserScale, matScales(nScale).tUserScale, matScales(nScale).tDevScale)

        fOriginX = tScale.fOriginX
        fOriginY = tScale.fOriginY
        fWidth = tScale.fWidth
        fHeight = tScale.fHeight
    End Sub

    ''' <summary>
    ''' The scale of a chart zone: its area; the price plot's for the system plot and the stops.
    ''' </summary>
    Private Function IOTPicture_GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer Implements IOTPicture.GetScale
        If nGraphZone < enuPCDChartZone.enuChartZonePricePlot OrElse nGraphZone = enuPCDChartZone.enuChartZoneStops OrElse nGraphZone >= enuChartArea.enuChartAreaDates Then Return enuChartArea.enuChartAreaPrice
        Return nGraphZone
    End Function

    Private ReadOnly Property IOTPicture_UserScales(ByVal nScale As Integer) As TypeUserScale Implements IOTPicture.UserScales
        Get
            Return matScales(nScale)
        End Get
    End Property

    ''' <summary>
    ''' True when the box of fDevWidth by fDevHeight pixels at the user point, moved by the pixel
    ''' offsets, lies in the zone's area.
    ''' </summary>
    Private Function IOTPicture_Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean Implements IOTPicture.Clip
        Dim nScale As Integer = IOTPicture_GetScale(nChartZone)
        Dim fX, fY As Single

        ConvertCoordinates(nScale, True, fUserX, fUserY, fX, fY)
        fX += fHPixelOffset * mfOnePixelSizeX
        fY += fVPixelOffset * mfOnePixelSizeY
        Return WithinArea(nScale, fX, fY, True) AndAlso WithinArea(nScale, fX + fDevWidth, fY + fDevHeight, True)
    End Function

    ''' <summary>
    ''' A full plot not in use, for a plot of its own; enuChartZoneNone when all are taken.
    ''' </summary>
    Private Function IOTPicture_GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone Implements IOTPicture.GetPlotArea
        For n As Integer = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
            If Not matPlotInfo(n).bVisible AndAlso matPlotInfo(n).sCaption Is Nothing Then
                matPlotInfo(n).sCaption = sCaption
                Return CType(n, enuPCDChartZone)
            End If
        Next n
        Return enuPCDChartZone.enuChartZoneNone
    End Function

    Private Sub IOTPicture_ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone) Implements IOTPicture.ReleasePlotArea
        If nPlotArea < enuPCDChartZone.enuChartZonePlot1 OrElse nPlotArea > enuPCDChartZone.enuChartZonePlot16 Then Exit Sub
        matPlotInfo(nPlotArea) = New tPlotInfo
        MakeScales()
        SetDirty("ReleasePlotArea")
    End Sub

    Private Property IOTPicture_PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String Implements IOTPicture.PlotCaption
        Get
            Return matPlotInfo(IOTPicture_GetScale(nPlotArea)).sCaption
        End Get
        Set(ByVal Value As String)
            matPlotInfo(IOTPicture_GetScale(nPlotArea)).sCaption = Value
        End Set
    End Property

    Private Sub IOTPicture_CancelGraph(ByVal oGraph As IOTGraph) Implements IOTPicture.CancelGraph
        IOTGraphManager_DeleteGraph(oGraph)
    End Sub

    ''' <summary>
    ''' The plots are plotted again at the next drawing.
    ''' </summary>
    Private Sub IOTPicture_RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx) Implements IOTPicture.RecalcChart
        MakeScales()
        SetDirty("RecalcChart")
    End Sub

    Private Sub IOTPicture_SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Integer) Implements IOTPicture.SetCrossHairs
        mbCrosshairs = bVisible
        mfCrosshairsX = lX
    End Sub

    Private Sub IOTPicture_AsyncSetFocus(ByVal lWndLostFocus As Integer) Implements IOTPicture.AsyncSetFocus
        moPicture.AsyncSetFocus(lWndLostFocus)
    End Sub

    Private ReadOnly Property IOTPicture_LeftTBO() As Integer Implements IOTPicture.LeftTBO
        Get
            Return mlTBOLeftDate
        End Get
    End Property

    Private ReadOnly Property IOTPicture_RightTBO() As Integer Implements IOTPicture.RightTBO
        Get
            Return mlTBORightDate
        End Get
    End Property

    Private ReadOnly Property IOTPicture_OnePixelSizeX() As Single Implements IOTPicture.OnePixelSizeX
        Get
            Return mfOnePixelSizeX
        End Get
    End Property

    Private ReadOnly Property IOTPicture_OnePixelSizeY() As Single Implements IOTPicture.OnePixelSizeY
        Get
            Return mfOnePixelSizeY
        End Get
    End Property

    Private ReadOnly Property IOTPicture_API() As Boolean Implements IOTPicture.API
        Get
            Return moPicture.API
        End Get
    End Property

    Private ReadOnly Property IOTPicture_hWnd() As Integer Implements IOTPicture.hWnd
        Get
            Return moPicture.hWnd
        End Get
    End Property

    Private Property IOTPicture_hDC() As Integer Implements IOTPicture.hDC
        Get
            Return moPicture.hDC
        End Get
        Set(ByVal Value As Integer)
            moPicture.hDC = Value
        End Set
    End Property

    Private Property IOTPicture_BufferDrawing() As Boolean Implements IOTPicture.BufferDrawing
        Get
            Return moPicture.BufferDrawing
        End Get
        Set(ByVal Value As Boolean)
            moPicture.BufferDrawing = Value
        End Set
    End Property

    Private Property IOTPicture_DrawMode() As enuPCDDrawMode Implements IOTPicture.DrawMode
        Get
            Return moPicture.DrawMode
        End Get
        Set(ByVal Value As enuPCDDrawMode)
            moPicture.DrawMode = Value
        End Set
    End Property

    Private Property IOTPicture_TextAlign() As Integer Implements IOTPicture.TextAlign
        Get
            Return moPicture.TextAlign
        End Get
        Set(ByVal Value As Integer)
            moPicture.TextAlign = Value
        End Set
    End Property

    Private Property IOTPicture_FillColor() As Integer Implements IOTPicture.FillColor
        Get
            Return moPicture.FillColor
        End Get
        Set(ByVal Value As Integer)
            moPicture.FillColor = Value
        End Set
    End Property

    Private Property IOTPicture_FillStyle() As enuFillStyle Implements IOTPicture.FillStyle
        Get
            Return moPicture.FillStyle
        End Get
        Set(ByVal Value As enuFillStyle)
            moPicture.FillStyle = Value
        End Set
    End Property

    Private Property IOTPicture_BackColor() As Integer Implements IOTPicture.BackColor
        Get
            Return mlColorBackground
        End Get
        Set(ByVal Value As Integer)
            mlColorBackground = Value
        End Set
    End Property

    Private Property IOTPicture_ForeColor() As Integer Implements IOTPicture.ForeColor
        Get
            Return mlColorText
        End Get
        Set(ByVal Value As Integer)
            mlColorText = Value
        End Set
    End Property

    Private Property IOTPicture_MousePointer() As Integer Implements IOTPicture.MousePointer
        Get
            Return moPicture.MousePointer
        End Get
        Set(ByVal Value As Integer)
            moPicture.MousePointer = Value
        End Set
    End Property

    Private Property IOTPicture_Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer Implements IOTPicture.Palette
        Get
            Return moPicture.Palette(nPaletteIndex)
        End Get
        Set(ByVal Value As Integer)
            moPicture.Palette(nPaletteIndex) = Value
        End Set
    End Property

    Private Property IOTPicture_CurrentX() As Single Implements IOTPicture.CurrentX
        Get
            Return mfCurrentX
        End Get
        Set(ByVal Value As Single)
            mfCurrentX = Value
        End Set
    End Property

    Private Property IOTPicture_CurrentY() As Single Implements IOTPicture.CurrentY
        Get
            Return mfCurrentY
        End Get
        Set(ByVal Value As Single)
            mfCurrentY = Value
        End Set
    End Property

    Private Property IOTPicture_LineStyle() As enuLineStyle Implements IOTPicture.LineStyle
        Get
            Return mnLineStyle
        End Get
        Set(ByVal Value As enuLineStyle)
            mnLineStyle = Value
        End Set
    End Property

    Private Property IOTPicture_LineWidth() As Short Implements IOTPicture.LineWidth
        Get
            Return mnLineWidth
        End Get
        Set(ByVal Value As Short)
            mnLineWidth = Math.Max(CShort(1), Value)
        End Set
    End Property

    ''' <summary>
    ''' The scale the user units of the drawing calls are in (enuChartAreaZMin: device pixels).
    ''' </summary>
    Private Property IOTPicture_DrawScale() As Integer Implements IOTPicture.DrawScale
        Get
            Return mlDrawScale
        End Get
        Set(ByVal Value As Integer)
            mlDrawScale = Value
        End Set
    End Property

    Private Property IOTPicture_PriceMagnet() As Boolean Implements IOTPicture.PriceMagnet
        Get
            Return mbPriceMagnet
        End Get
        Set(ByVal Value As Boolean)
            mbPriceMagnet = Value
        End Set
    End Property

    Private Property IOTPicture_UseClip() As Boolean Implements IOTPicture.UseClip
        Get
            Return mbUseClip
        End Get
        Set(ByVal Value As Boolean)
            mbUseClip = Value
        End Set
    End Property

    Private Property IOTPicture_PriceScalePosition() As enuPriceScalePosition Implements IOTPicture.PriceScalePosition
        Get
            Return mnPriceScalePosition
        End Get
        Set(ByVal Value As enuPriceScalePosition)
            mnPriceScalePosition = Value
        End Set
    End Property

#End Region

#Region " IOTGraph: the chart as a graph of a picture "

    Private Sub IOTGraph_Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        Initialize(oPicture, msChartID)
        If Not oDP Is Nothing Then SetData(oDP)
    End Sub

    Private Sub IOTGraph_Terminate() Implements IOTGraph.Terminate
        Dispose()
    End Sub

    Private Sub IOTGraph_Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw
        Redraw()
    End Sub

    ''' <summary>
    ''' Places the chart at (fX, fY) of its device, fWidth by fHeight pixels.
    ''' </summary>
    Private Sub IOTGraph_Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
        mfOriginX = fX
        mfOriginY = fY
        mfWidth = fWidth
        mfHeight = fHeight
        MakeScales()
        SetDirty("Move")
    End Sub

    Private Function IOTGraph_MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseDown
        Return MouseDown(nButton, nShift, fX, fY)
    End Function

    Private Function IOTGraph_MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseMove
        Return MouseMove(nButton, nShift, fX, fY)
    End Function

    Private Function IOTGraph_MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseUp
        Return MouseUp(nButton, nShift, fX, fY)
    End Function

    ''' <summary>
    ''' Scrolls the chart a bar back (up) or forward.
    ''' </summary>
    Private Function IOTGraph_MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        If moDP Is Nothing OrElse moDP.NumRec = 0 Then Return False
        mdRightDate = moDP.Date(Math.Max(0, Math.Min(moDP.NumRec - 1, mnLastRec + If(bScrollUp, -1, 1))))
        MakeScales()
        RefreshIfShown("MouseScroll")
        Return True
    End Function

    Private Function IOTGraph_DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.DblClick
        Return DoubleClick(fX, fY)
    End Function

    ''' <summary>
    ''' Deletes the graph at the device point.
    ''' </summary>
    Private Function IOTGraph_Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.Delete
        Dim tArea As tScale

        For Each oGraph As IOTGraph In mcolGraphs.ToArray
            tArea = GraphArea(oGraph)
            If oGraph.Delete(fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight) Then
                IOTGraphManager_DeleteGraph(oGraph)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Edits the chart's template.
    ''' </summary>
    Private Function IOTGraph_DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings
        goChartTemplateMgr.EditTemplate(moTemplate, AppPath() & OTMDB, moTemplate.Category, goGlobals.Mode)
        Return True
    End Function

    Private Sub IOTGraph_Refresh() Implements IOTGraph.Refresh
        Redraw()
    End Sub

    Private Function IOTGraph_IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean Implements IOTGraph.IsOutdated
        Return Not oDP Is moDP
    End Function

    ''' <summary>
    ''' The chart has no graph properties of its own.
    ''' </summary>
    Private Function IOTGraph_GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
        Return Nothing
    End Function

    Private Sub IOTGraph_SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
    End Sub

    Private ReadOnly Property IOTGraph_Type() As enuGraphType Implements IOTGraph.Type
        Get
            Return enuGraphType.enuGraphTypeChart
        End Get
    End Property

    Private Property IOTGraph_GraphScale() As Integer Implements IOTGraph.GraphScale
        Get
            Return mlGraphScale
        End Get
        Set(ByVal Value As Integer)
            mlGraphScale = Value
        End Set
    End Property

    Private ReadOnly Property IOTGraph_Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            Return mbDirty OrElse mbDirtyGraphs
        End Get
    End Property

    Private Property IOTGraph_Selected() As Boolean Implements IOTGraph.Selected
        Get
            Return mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    Private Property IOTGraph_DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return moDP
        End Get
        Set(ByVal Value As IOTDP)
            SetData(Value, moRTData)
        End Set
    End Property

    Private ReadOnly Property IOTGraph_PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Return moPicture
        End Get
    End Property

    ''' <summary>
    ''' The chart's settings are its template's; it keeps none as a graph.
    ''' </summary>
    Private Function IOTGraph_GetSettings() As Object Implements IOTGraph.GetSettings
        Return Nothing
    End Function

    Private Sub IOTGraph_SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
    End Sub

    Private ReadOnly Property IOTGraph_IsEmpty() As Boolean Implements IOTGraph.IsEmpty
        Get
            Return moDP Is Nothing OrElse moDP.NumRec = 0
        End Get
    End Property

    Private Function IOTGraph_GetTag() As Object Implements IOTGraph.GetTag
        Return moTag
    End Function

    Private Sub IOTGraph_SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
        moTag = oValue
    End Sub

    ''' <summary>
    ''' The chart's ID, its name to the data and analysis it is notified of.
    ''' </summary>
    Public ReadOnly Property Name() As String Implements IOTGraph.Name, IOTDataNotify.Name, IOTAnalyzeNotify.Name
        Get
            Return msChartID
        End Get
    End Property

#End Region

#Region " IOTGraphManager "

    ''' <summary>
    ''' Adds a graph (a drawing tool) in chart zone nChartZone; it draws on the chart.
    ''' </summary>
    Public Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
        mcolGraphs.Add(oGraph)
        oGraph.Initialize(Me, Me, moDP)
        oGraph.GraphScale = IOTPicture_GetScale(nChartZone)
        mbDirtyGraphs = True
    End Sub

    Private Sub IOTGraphManager_DeleteGraph(ByRef oGraph As Object) Implements IOTGraphManager.DeleteGraph
        Dim oDeleted As IOTGraph = CType(oGraph, IOTGraph)

        If oDeleted Is moSelectedGraph Then GraphDeActivate()
        If mcolGraphs.Remove(oDeleted) Then oDeleted.Terminate()
        oGraph = Nothing
        mbDirtyGraphs = True
    End Sub

    Private Function IOTGraphManager_CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
        Dim oPlot As IOTSystemPlotEx = New CSystemPlot

        oPlot.Initialize(Me, oDP, nPeriodicity, nCompression, sCaption, nPlotType, enuPCDChartZone.enuChartZonePricePlot)
        oPlot.SetChild(oChild)
        oPlot.ProgID = sProgId
        oPlot.Name = sName
        mcolPlots.Add(oPlot)
        SetDirty("CreateSystemPlot")
        Return oPlot
    End Function

    Private Sub IOTGraphManager_DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
        Dim nArea As enuPCDChartZone = oSystemPlot.PlotArea

        mcolPlots.Remove(oSystemPlot)
        For Each colPlots As Generic.Dictionary(Of String, IOTSystemPlotEx) In {mcolSystemPlots, mcolFilterPlots}
            If colPlots.ContainsKey(oSystemPlot.ProgID) AndAlso colPlots(oSystemPlot.ProgID) Is oSystemPlot Then colPlots.Remove(oSystemPlot.ProgID)
        Next
        oSystemPlot.Terminate(False)
        If nArea >= enuPCDChartZone.enuChartZonePlot1 AndAlso nArea <= enuPCDChartZone.enuChartZonePlot16 Then
            matPlotInfo(nArea).nNumPlots -= 1
            If matPlotInfo(nArea).nNumPlots <= 0 Then IOTPicture_ReleasePlotArea(nArea)
        End If
        SetDirty("DeleteSystemPlot")
    End Sub

    Private ReadOnly Property IOTGraphManager_SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
        Get
            Return moSelectedGraph
        End Get
    End Property

    Private ReadOnly Property IOTGraphManager_OTPicture() As IOTPicture Implements IOTGraphManager.OTPicture
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The drawing tool the mouse draws next (none by default).
    ''' </summary>
    Public Property GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
        Get
            Return mnGraphMode
        End Get
        Set(ByVal Value As enuPCDGraphMode)
            mnGraphMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Page Up and Page Down page the bars shown; Delete deletes the selected graph; other keys go
    ''' to it.
    ''' </summary>
    Public Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown, IOTGraph.KeyDown
        If nKeyCode = Keys.PageUp OrElse nKeyCode = Keys.PageDown Then
            PageBars(If(nKeyCode = Keys.PageUp, -1, 1))
            Return True
        End If
        If moSelectedGraph Is Nothing Then Return False
        If nKeyCode = Keys.Delete Then
            IOTGraphManager_DeleteGraph(moSelectedGraph)
            GraphChanged(Nothing)
            Return True
        End If
        Return moSelectedGraph.KeyDown(nKeyCode, nShift)
    End Function

    Public Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
        Dim tArea As tScale

        For Each oGraph As IOTGraph In mcolGraphs.ToArray
            tArea = GraphArea(oGraph)
            If oGraph.DblClick(fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The topmost graph that takes the press is selected; a press beside them all selects
    ''' none.
    ''' </summary>
    Public Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
        Dim tArea As tScale

        If TradePlanMouse(0, nButton, nShift, fX, fY) Then Return True
        For j As Integer = mcolGraphs.Count - 1 To 0 Step -1
            tArea = GraphArea(mcolGraphs(j))
            If mcolGraphs(j).MouseDown(nButton, nShift, fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight) Then
                If Not mcolGraphs(j) Is moSelectedGraph Then IOTPicture_GraphSelChange(mcolGraphs(j))
                Return True
            End If
        Next j
        GraphDeActivate()
        Return False
    End Function

    ''' <summary>
    ''' Moves the crosshairs to the point; the selected graph takes the move.
    ''' </summary>
    Public Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
        Dim tArea As tScale

        mfCrosshairsX = fX
        mfCrosshairsY = fY
        If TradePlanMouse(1, nButton, nShift, fX, fY) Then Return True
        If moSelectedGraph Is Nothing Then Return False
        tArea = GraphArea(moSelectedGraph)
        Return moSelectedGraph.MouseMove(nButton, nShift, fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight)
    End Function

    Public Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
        Dim tArea As tScale

        If TradePlanMouse(2, nButton, nShift, fX, fY) Then Return True
        If moSelectedGraph Is Nothing Then Return False
        tArea = GraphArea(moSelectedGraph)
        Return moSelectedGraph.MouseUp(nButton, nShift, fX, fY, tArea.fOriginX, tArea.fOriginY, tArea.fWidth, tArea.fHeight)
    End Function

    ''' <summary>
    ''' The screen rectangle of the graph's area.
    ''' </summary>
    Private Function GraphArea(ByVal oGraph As IOTGraph) As tScale
        Dim tArea As tScale = matScales(oGraph.GraphScale).tDevScale

        MakeScreenScale(tArea)
        Return tArea
    End Function

#End Region

#Region " Notifications "

    Private Sub IOTGraphNotify_NotifyGraphAdded(ByVal oGraph As IOTGraph) Implements IOTGraphNotify.NotifyGraphAdded
        mbDirtyGraphs = True
    End Sub

    Private Sub IOTGraphNotify_NotifyGraphDeleted(ByVal oGraph As IOTGraph) Implements IOTGraphNotify.NotifyGraphDeleted
        mbDirtyGraphs = True
    End Sub

    Private Sub IOTGraphNotify_NotifyGraphChanged(ByVal oGraph As IOTGraph) Implements IOTGraphNotify.NotifyGraphChanged
        mbDirtyGraphs = True
    End Sub

    ''' <summary>
    ''' The settings of the chart's graphs, one after the other.
    ''' </summary>
    Private Function IOTGraphNotify_GraphData() As Byte() Implements IOTGraphNotify.GraphData
        Dim colData As New Generic.List(Of Byte)

        For Each oGraph As IOTGraph In mcolGraphs
            Dim abSettings() As Byte = TryCast(oGraph.GetSettings, Byte())
            If Not abSettings Is Nothing Then colData.AddRange(abSettings)
        Next
        Return colData.ToArray
    End Function

    Private Property IOTGraphNotify_Tag() As Integer Implements IOTGraphNotify.Tag
        Get
            Return mnNotifyTag
        End Get
        Set(ByVal Value As Integer)
            mnNotifyTag = Value
        End Set
    End Property

    ''' <summary>
    ''' The last tick of a batch draws the chart again.
    ''' </summary>
    Private Sub IOTDataNotify_NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        If bLastTick Then RefreshIfShown("NotifyTick")
    End Sub

    ''' <summary>
    ''' New bars of the chart's timeframe are shown; a chart that showed the last bar shows the
    ''' new last bar.
    ''' </summary>
    Private Sub IOTDataNotify_NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        If nPeriodicity <> mnPeriodicity OrElse nCompression <> mnCompression Then Exit Sub
        If mnLastRec + nNumBars >= moDP.NumRec - 1 Then mdRightDate = Date.MinValue
        MakeScales()
        RefreshIfShown("NotifyBars")
    End Sub

    ''' <summary>
    ''' The chart's timeframe was loaded again: its bars are shown.
    ''' </summary>
    Private Sub IOTDataNotify_NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
        If nPeriodicity <> mnPeriodicity OrElse nCompression <> mnCompression OrElse oRTData.DP(nPeriodicity, nCompression) Is Nothing Then Exit Sub
        SetData(oRTData.DP(nPeriodicity, nCompression), oRTData)
        RefreshIfShown("NotifyChange")
    End Sub

    Private ReadOnly Property IOTDataNotify_IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return True
        End Get
    End Property

    Private Sub IOTAnalyzeNotify_NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTAnalyzeNotify.NotifyVote
        moAnalyze = oAnalysis
        RefreshIfShown("NotifyVote")
    End Sub

    Private Sub IOTAnalyzeNotify_NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTAnalyzeNotify.NotifyChange
        moAnalyze = oAnalysis
        RefreshIfShown("NotifyAnalysisChange")
    End Sub

#End Region

    ''' <summary>
    ''' Lets go of the plots, the graphs and the device's buffers.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not goBrokerManager Is Nothing Then goBrokerManager.DestroyPlot(msChartID)
        For Each oPlot As IOTSystemPlotEx In mcolPlots
            oPlot.Terminate(False)
        Next
        mcolPlots.Clear()
        mcolSystemPlots.Clear()
        mcolFilterPlots.Clear()
        For Each oGraph As IOTGraph In mcolGraphs
            oGraph.Terminate()
        Next
        mcolGraphs.Clear()
        If Not moPicture Is Nothing Then
            For Each lBuffer As Integer In {mlChartBuffer, mlLocksBuffer, mlBidAskBuffer, mlGraphBuffer, mlDataValuesBuffer}
                moPicture.DestroyBuffer(lBuffer)
            Next
        End If
        moPicture = Nothing
        moDP = Nothing
        moRTData = Nothing
    End Sub

End Class
