Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70

Public Class CTradePlanPlotManager
    Inherits CGraphBase
    Implements IOTGraphManager, IDisposable

    ''' <summary>
    ''' The trade-plan service that every state query and every order, stop or plan change goes
    ''' through; most methods return early when it is Nothing.
    ''' </summary>
    Private moTradePlanManager As ITradePlanManager
    Private moDataManager As IDataManager
    ''' <summary>
    ''' Set by Initialize; DrawStopsIntoBuffers asks it once for the system plot that the condition
    ''' plots draw into.
    ''' </summary>
    Private moGraphManager As IOTGraphManager
    ''' <summary>
    ''' Created on the first DrawStopsIntoBuffers call and reused on later ones; Terminate drops the
    ''' reference.
    ''' </summary>
    Private moPlot As CSystemPlotExBase
    Private moPicture As IOTPicture
    ''' <summary>
    ''' Declared WithEvents so its Click event reaches moChevronMenu_Click; InitializeChevronMenu
    ''' disposes and rebuilds its items before each right-click show.
    ''' </summary>
    Private WithEvents moChevronMenu As CContextMenu = New CContextMenu

    ''' <summary>
    ''' Chart template fetched on every Draw; supplies the display settings for markers and plots,
    ''' the chevron font DrawPrice uses and the option-curve colours.
    ''' </summary>
    Private moTemplate As VTCore70.CChartTemplate
    Private moOTUtility As IOTUtility

    ''' <summary>
    ''' Picture background colour captured in InitializeChevrons. Many colour choices test its low
    ''' byte, its second byte or its sign, and tags of a completed plan are filled with it so they
    ''' blend into the chart.
    ''' </summary>
    Private mnColorBackground As Integer
    ''' <summary>
    ''' One record per plan step plus one spare slot, because SetStepInfo ReDims to nNumSteps; the
    ''' spare keeps its defaults, so its bLastOrder and bDrawn stay False and loops over the full
    ''' length skip it.
    ''' </summary>
    Private matStepRecord() As TypeStepRecord
    ''' <summary>
    ''' Tag table. Slot 0 is the initial "T" or "C" close tag at the data area's edge, slot 1 the
    ''' position, options or dragged "T" tag. Virtuals, thresholds, orders, bracket stops and
    ''' fulcrum levels are appended after these, in that order, on every rebuild.
    ''' </summary>
    Private matTradingChevron() As TypeTradingChevron

    ''' <summary>
    ''' Interaction state kept across redraws: nClicked is the dragged slot (-1 for none),
    ''' nMouseOver the hovered slot, and fOrderLevel/fStopLevel are the prices last chosen by
    ''' dragging.
    ''' </summary>
    Private mtState As TypeState
    ''' <summary>
    ''' True from a left-button MouseDown that hits a tag until the next MouseUp, or until a
    ''' rejected stop change ends the move.
    ''' </summary>
    Private mbMovingTradingChevron As Boolean
    ''' <summary>
    ''' Set by MouseMove once a tag is actually moved. MouseUp uses it to tell a drag, which commits
    ''' a price, from a plain click, which runs the tag's own action.
    ''' </summary>
    Private mbDragging As Boolean
    ''' <summary>
    ''' Stacking reserves in device units. They pull the clip limits inward at the two edges so that
    ''' stacked, clipped tags stay visible. Layout grows them to 3 pixels per overlap, and they are
    ''' reset to 0 after each Draw and each ChevronAreaWidth.
    ''' </summary>
    Private mnMaxHeightTop As Integer
    Private mnMaxHeightBottom As Integer

    ''' <summary>
    ''' Text height read by ClipTradingChevron. SetPolygon sets it with 2 pixels of padding and
    ''' SetTradingChevron sets it without padding, so it holds whichever of the two ran last.
    ''' </summary>
    Private mnHeight As Integer
    ''' <summary>
    ''' Tag width, TextWidth("ABC") plus 4 pixels, set by SetPolygon; DrawChevronsIntoBuffers shifts
    ''' each repeated tag right by this amount per overlap.
    ''' </summary>
    Private mnWidth As Integer
    Private mnChevronWidth As Integer
    ''' <summary>
    ''' Count of non-price virtuals and orders. CalcNonPriceConditions only adds to it, and
    ''' DrawNonPriceStops is the only place that sets it back to 0. ClipTradingChevron and
    ''' CheckPriceInRange reserve one text row for every four of them, plus one row.
    ''' </summary>
    Private mnNonPriceConditions As Integer
    Private msFormat As String

    ''' <summary>
    ''' Device units per screen pixel, copied from the picture in InitializeChevrons; every pixel
    ''' offset in the layout is scaled by these two values.
    ''' </summary>
    Private mfOnePixelSizeX As Single
    Private mfOnePixelSizeY As Single
    ''' <summary>
    ''' Clone of the picture's graph font reduced to 6 points. TextWidth and TextHeight measure with
    ''' it, so it must be set before any layout runs.
    ''' </summary>
    Private moFont As stdole.IFont

    ''' <summary>
    ''' True when the price scale is on the left; WithinTradingChevron reads it to choose which of
    ''' its two flags to return.
    ''' </summary>
    Private mbScaleAtLeft As Boolean
    Private mbSelected As Boolean = False

    ''' <summary>
    ''' The only property reachable through GetProperties and SetProperties, under id -9999.
    ''' </summary>
    Private mnChartZone As VTBase70.enuPCDChartZone

    ''' <summary>
    ''' Set at the end of a complete Draw and cleared by Terminate. The mouse handlers return False
    ''' until it is set, because they need the geometry that Draw leaves in the tag table.
    ''' </summary>
    Private mbDrawn As Boolean

    ''' <summary>
    ''' Compared with moOTUtility.Mode in Draw and in ChevronAreaWidth; when the two are equal,
    ''' neither method lays out tags.
    ''' </summary>
    Private Const MIN_CHEVRON_HEIGHT As Integer = 10
    Private Const FONT_SIZE As Integer = 6
    ''' <summary>
    ''' Bound for the afX0/afY0 arrays in SetPolygon and, less one, for the 5-point shadow arrays in
    ''' DrawTradingChevron.
    ''' </summary>
    Private Const CHEVRON_POINTS As Integer = 5

    ''' <summary>
    ''' Same value as the GDI ExtTextOut ETO_CLIPPED flag; it is passed to ClipText so labels are
    ''' cut to the flag rectangle.
    ''' </summary>
    Private Const ETO_CLIPPED As Integer = &H4

    ''' <summary>
    ''' Tag kinds. Fulcrum levels are stored as enuChevron with bFulcrum set. The value of
    ''' enuChevron (1) doubles as the slot index of the dragged "T" tag in
    ''' InitializeTradingChevrons.
    ''' </summary>
    Private Enum enuChevronTypes
        enuInitial = 0
        enuChevron = 1
        enuOrder = 2
        enuVirtual = 3
        enuPosition = 4
        enuFulcrum = 5
    End Enum

    ''' <summary>
    ''' Per-step marker: the step's bar, its X in device units and whether it was drawn.
    ''' DrawTradingChevron needs these to run a line from the marker to the tag.
    ''' </summary>
    Private Structure TypeStepRecord
        Friend fXPos As Single
        Friend nRecNum As Integer
        Friend bLastOrder As Boolean
        Friend bDrawn As Boolean
    End Structure

    ''' <summary>
    ''' One tag. afX/afY hold a 5-point outline for price tags or a 2-point hit rectangle for
    ''' non-price ones; fPriceDev2 is the device Y after clipping and stacking.
    ''' </summary>
    Private Structure TypeTradingChevron
        Friend fCurrentPrice As Single
        Friend fPriceDev2 As Single
        Friend afX() As Single
        Friend afY() As Single
        Friend sLabel As String
        ''' <summary>
        ''' Lower slot indices this tag overlaps. The last element is always a free slot, so the
        ''' real entries are 0 to Length-2, and appending writes to Length-1 and then grows the
        ''' array by one.
        ''' </summary>
        Friend anOverlapPairs() As Integer
        ''' <summary>
        ''' Number of overlaps recorded for this tag. Layout shifts the tag right by mnWidth per
        ''' repeat, and DrawChevronsIntoBuffers resets the count to 0 after painting.
        ''' </summary>
        Friend nRepeat As Integer
        Friend nType As enuChevronTypes
        Friend nStep As Integer
        Friend nCondition As Integer
        Friend nOrder As Integer
        Friend bClicked As Boolean
        Friend bAvailable As Boolean
        Friend bPriceBased As Boolean
        Friend bThreshold As Boolean
        Friend bCloseButton As Boolean
        Friend bHideFlag As Boolean
        Friend nFillColor As Integer
        Friend nTextColor As Integer
        ''' <summary>
        ''' Slot of the tag that a threshold ("TH") or bracket-stop ("ST") tag belongs to, which is
        ''' always the slot just before it; -1 for every other tag.
        ''' </summary>
        Friend nParent As Integer
        ''' <summary>
        ''' Picture buffer handle; 0 means no buffer exists yet, and DestroyBuffers sets it back to
        ''' 0.
        ''' </summary>
        Friend nBuffer As Integer
        Friend bFulcrum As Boolean
        Friend nFulcrumID As Integer
        Friend nPeriodicity As VTBase70.enuPeriodicity
        Friend nCompression As Short
        ''' <summary>
        ''' True when the price fell outside the clip band at SetTypeInfo time; clipped tags are
        ''' left out of the overlap checks and out of ChevronAreaWidth.
        ''' </summary>
        Friend bClipped As Boolean
        Friend sTPExchange As String
        ''' <summary>
        ''' Set only on the position tag of a spread plan; a click on that tag opens the spread
        ''' symbol's chart.
        ''' </summary>
        Friend tSymbolInfo As Nullable(Of tSymbol)
    End Structure

    Private Structure TypeState
        Friend fStopLevel As Single
        Friend fOrderLevel As Single
        Friend nClicked As Integer
        Friend nMouseOver As Integer
        Friend bEditMode As Boolean
    End Structure

    ''' <summary>
    ''' Text clip rectangle for a tag's label and flag, in device units.
    ''' </summary>
    Private Structure TypeRect
        Friend nLeft As Integer
        Friend nTop As Integer
        Friend nRight As Integer
        Friend nBottom As Integer
    End Structure

    ''' <summary>
    ''' Only stores the services; the picture, graph manager and data provider arrive later through
    ''' Initialize.
    ''' </summary>
    Friend Sub New(ByVal oTradePlanManager As ITradePlanManager, ByVal oDataManager As IDataManager, ByVal oOTUtility As IOTUtility)
        Me.moTradePlanManager = oTradePlanManager
        Me.moDataManager = oDataManager
        Me.moOTUtility = oOTUtility
    End Sub

    ''' <summary>
    ''' Drops references only; child graphs are not terminated here.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        moTradePlanManager = Nothing
        moDataManager = Nothing
        moOTUtility = Nothing
        mcolGraphs = Nothing
        moChevronMenu = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Next key handed out by AddGraph; DeleteGraph(Nothing) and Terminate reset it to 0.
    ''' </summary>
    Private mnGraphKey As Integer
    Private mcolGraphs As New SortedList(32)
    ''' <summary>
    ''' The tag is set before Add because the list key is read back with GetTag. The child graph is
    ''' initialised with whatever picture and data provider this manager holds at the time of the
    ''' call.
    ''' </summary>
    Private Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
        oGraph.SetTag(mnGraphKey)
        mnGraphKey += 1
        mcolGraphs.Add(oGraph.GetTag, oGraph)
        oGraph.GraphScale = nChartZone
        oGraph.Initialize(moPicture, Me, moDP)
    End Sub

    ''' <summary>
    ''' Passing Nothing terminates every child graph and starts a new list with the key counter at
    ''' 0; otherwise only the given graph is terminated and removed under its tag.
    ''' </summary>
    Private Sub DeleteGraph(ByRef oGraph As Object) Implements IOTGraphManager.DeleteGraph
        Dim oIGraph As IOTGraph

        If oGraph Is Nothing Then
            For Each oIGraph In mcolGraphs.Values
                oIGraph.Terminate()
            Next
            mcolGraphs = New SortedList
            mnGraphKey = 0
        Else
            oIGraph = CType(oGraph, IOTGraph)
            oIGraph.Terminate()
            mcolGraphs.Remove(oIGraph.GetTag)
        End If
    End Sub

    Private ReadOnly Property OTPicture() As IOTPicture Implements IOTGraphManager.OTPicture
        Get
            Return moPicture
        End Get
    End Property

    Private Function IOTGraphManager_CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
        Throw New System.NotImplementedException("IOTGraphManager_CreateSystemPlot: not implemented.")
    End Function

    Private Sub IOTGraphManager_DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
        Throw New System.NotImplementedException("IOTGraphManager_DeleteSystemPlot: not implemented.")
    End Sub

    Private Property IOTGraphManager_GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
        Get
            Throw New System.NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
        End Get
        Set(ByVal Value As enuPCDGraphMode)
            Throw New System.NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
        End Set
    End Property

    Private ReadOnly Property SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
        Get
            Throw New System.NotImplementedException("IOTGraphManager_SelectedGraph: not implemented.")
        End Get
    End Property

    ''' <summary>
    ''' These IOTGraphManager input hooks have empty bodies and return False; the CGraphBase
    ''' overrides further down handle the mouse.
    ''' </summary>
    Private Function IOTGraphManager_DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
    End Function

    Private Function IOTGraphManager_KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
    End Function

    Private Function IOTGraphManager_MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
    End Function

    Private Function IOTGraphManager_MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
    End Function

    Private Function IOTGraphManager_MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
    End Function

    ''' <summary>
    ''' Only stores the picture, manager and data provider; no tag is built or drawn until Draw
    ''' runs.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim e As String = String.Empty
        Try
            moPicture = oPicture
            moGraphManager = oGraphManager
            moDP = oDP
            If moDP Is Nothing Then Exit Sub
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    Public Overrides Sub Terminate()
        Dim e As String = String.Empty
        Dim oGraph As CGraphBase
        Try
            ' Buffers are destroyed first because DestroyBuffers needs moPicture, which is cleared
            ' a few lines below.
            Me.DestroyBuffers()
            mbDrawn = False
            moDP = Nothing
            moPicture = Nothing
            moGraphManager = Nothing
            moPlot = Nothing
            moTemplate = Nothing
            ' Child graphs added through AddGraph are terminated and the key counter is reset, so
            ' a later AddGraph starts again at key 0.
            For Each oGraph In mcolGraphs.Values
                oGraph.Terminate()
            Next
            mcolGraphs.Clear()
            mnGraphKey = 0

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    Public Overloads Overrides ReadOnly Property Name() As String
        Get
            Dim e As String = String.Empty
            Dim sName As String

            Try
                sName = "TradePlanPlotManager: "
                ' The symbol is appended only when a data provider is present; otherwise the name
                ' is just the prefix.
                If Not moDP Is Nothing Then sName = sName & CType(moDP, CNSDPBase).Symbol
                Return sName

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only id -9999 is known. Any other id raises an ApplicationException that goes to the error
    ''' filter; if the filter catches it, the function returns Nothing.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropID As Short) As Object
        Dim e As String = String.Empty
        Try
            Select Case CType(nPropID, enuGraphProp)
                Case -9999
                    GetProperties = mnChartZone
                Case Else
                    Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Function

    ''' <summary>
    ''' Same single id as GetProperties; the value is cast to a chart zone and stored in
    ''' mnChartZone.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        Dim e As String = String.Empty
        Try
            Select Case CType(nPropID, enuGraphProp)
                Case -9999
                    mnChartZone = CType(Value, enuPCDChartZone)
                Case Else
                    Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    ''' <summary>
    ''' Always reports 0, and assignments are ignored.
    ''' </summary>
    Public Overloads Overrides Property GraphScale() As Integer
        Get
            Dim e As String = String.Empty
            Try
                Return 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' No tag is kept: GetTag always returns Nothing and SetTag ignores its argument.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Dim e As String = String.Empty
        Try
            Return Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Function

    Public Overrides Sub SetTag(ByVal oTag As Object)
        Dim e As String = String.Empty
        Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    Public Overloads Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim e As String = String.Empty
            Try
                Return 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Written by the mouse handlers to report a hit; the getter returns the last value written.
    ''' </summary>
    Public Overloads Overrides Property Selected() As Boolean
        Get
            Dim e As String = String.Empty
            Try
                Return mbSelected
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is persisted: GetSettings returns Nothing and SetSettings ignores its input.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Dim e As String = String.Empty
        Try
            Return Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Function

    Public Overrides Sub SetSettings(ByVal oSettings() As Byte)
        Dim e As String = String.Empty
        Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    ''' <summary>
    ''' True before Initialize supplies a data provider and again after Terminate clears it.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim e As String = String.Empty
            Try
                Return moDP Is Nothing
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Last bar record from GetLastBarInfo in Draw; DrawStopsIntoBuffers uses it as the default end
    ''' bar of the condition plots and for the recent order level.
    ''' </summary>
    Private mnEndRec As Integer
    ''' <summary>
    ''' Buffer handles for the condition plots and the option curves; 0 means the buffer has not
    ''' been created.
    ''' </summary>
    Private mnStopsBuffer As Integer
    Private mnOptionCurvesBuffer As Integer
    ''' <summary>
    ''' Rebuilds every buffer from the current plan state. The order matters: old buffers go first,
    ''' tags are initialised before they are drawn, and the stacking reserves are reset last so the
    ''' next layout starts from zero.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        ' Per-instance guard, so a Draw reached again while one is already running returns at
        ' once; the Finally clears it even when an error occurs.
        Static mbInDrawWithBuffers As Boolean
        Dim e As String = String.Empty
        Dim LastBarDate As Date
        Dim LastBarClose As Double

        Try

            If moPicture Is Nothing Then Exit Sub
            If moDP Is Nothing Then Exit Sub
            'if no dp then hide this plot.
            If CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Sub
            If moTradePlanManager Is Nothing Then Exit Sub
            If mbInDrawWithBuffers Then Exit Sub

            Try
                mbInDrawWithBuffers = True
                ' Nothing is drawn while the utility Mode equals MIN_CHEVRON_HEIGHT;
                ' ChevronAreaWidth makes the same test.
                If moOTUtility.Mode = MIN_CHEVRON_HEIGHT Then Exit Sub
                With CType(moDP, CNSDPBase)
                    ' Only cash, commodity, forex, fund, future and optionable-equity symbols get
                    ' tags.
                    If .SymbolType <> enuSymbolType.enuSymbolTypeCash AndAlso _
                       .SymbolType <> enuSymbolType.enuSymbolTypeCommodity AndAlso _
                       .SymbolType <> enuSymbolType.enuSymbolTypeForex AndAlso _
                       .SymbolType <> enuSymbolType.enuSymbolTypeFund AndAlso _
                       .SymbolType <> enuSymbolType.enuSymbolTypeFuture AndAlso _
                       .SymbolType <> enuSymbolType.enuSymbolTypeOptionableEquity Then Exit Sub
                End With
                ' Also fills mnEndRec, which DrawStopsIntoBuffers reads later in the same Draw.
                moDataManager.GetLastBarInfo(CType(moDP, CNSDPBase), mnEndRec, LastBarDate, LastBarClose)
                'analyze the style
                moTemplate = CType(CType(moPicture, INSChart).Template, VTCore70.CChartTemplate)
                If moTemplate Is Nothing Then
                    Exit Sub
                End If
                ' Works on a clone so the tags can use a 6 point font without changing the chart's
                ' graph font. TextHeight and TextWidth measure with this clone, so it must be set
                ' before any layout.
                ' A picture without a graph font of its own draws the tags in its default font.
                If TypeOf moPicture.GetGraphFont Is stdole.IFont Then
                    CType(moPicture.GetGraphFont, stdole.IFont).Clone(moFont)
                    moFont.Size = 6
                End If
                ' The state is requested at mtState.fOrderLevel, the level last set by dragging or
                ' clicking; ClosePosition sets it to 0.
                Dim tStateInfo As ITradePlan.TypeTradePlanState = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), mtState.fOrderLevel)
                'destroy buffers if required
                Me.DestroyBuffers()

                ' Initialisation and painting must see the same tStateInfo. Painting relies on the
                ' fPriceDev2 values, overlap lists and reserves that initialisation leaves behind.
                Me.InitializeChevrons(tStateInfo)
                Me.DrawChevronsIntoBuffers(tStateInfo)
                'Only draw in trading period if period is the same.
                If StrComp(tStateInfo.sTPExchange, moDP.TradePeriodPC.Exchange, vbTextCompare) = 0 Then
                    Me.DrawStopsIntoBuffers(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                    Me.DrawOptionCurvesIntoBuffer(tStateInfo)
                End If

                ' Reset after painting so the next layout grows the reserves from zero.
                mnMaxHeightTop = 0
                mnMaxHeightBottom = 0
                mbDrawn = True
            Finally
                mbInDrawWithBuffers = False
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles hover and drag. mbSelected reports a hit on a price tag, a hit on a non-price box,
    ''' or a move in progress. During a left-button move, the clicked tag's price follows the mouse,
    ''' rounded to the symbol's tick size, and the order or stop is adjusted live; MouseUp commits
    ''' the change.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As VTBase70.enuMouseButtons, ByVal Shift As VTBase70.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim e As String = String.Empty
        Dim bShowMenu As Boolean
        Dim fDevX As Single
        Dim fUserY As Single
        Try

            If Not mbDrawn Then Return False
            ' WithinTradingChevron also stores the hovered slot in mtState.nMouseOver, which
            ' DrawChevronsIntoBuffers uses to show that tag's price label.
            mbSelected = (WithinTradingChevron(fX, fY, False, mtState.nMouseOver, bShowMenu) Or WithinNonPriceStop(fX, fY) Or mbMovingTradingChevron)
            'need to check if within a trading chevron
            'an exception to not mbMovingTradingChevron is if the mouse moves
            ' while the left mouse button is depressed.
            If mbSelected Or mbMovingTradingChevron Then
                If mbMovingTradingChevron AndAlso nButton = enuMouseButtons.enuLeftButton Then
                    'only do this if this chevron is clicked
                    Dim nClicked As Integer = GetClicked()
                    ' If MouseDown marked no tag, the current point is hit-tested again with
                    ' marking switched on.
                    If nClicked < 0 Then
                        WithinTradingChevron(fX, fY, True, mtState.nMouseOver, bShowMenu)
                        nClicked = GetClicked()
                    End If
                    If nClicked < 0 Then
                        Return False
                    Else
                        ' Position tags cannot be dragged while a started, uncompleted plan
                        ' exists. And does not short-circuit, so PlanExists runs even when the
                        ' type differs.
                        If matTradingChevron(nClicked).nType = enuChevronTypes.enuPosition And PlanExists() Then
                            nClicked = -1
                        End If
                    End If
                    If nClicked >= 0 Then
                        If matTradingChevron(nClicked).nType = enuChevronTypes.enuInitial Then
                            ' For the initial tag, the price is read at the tag's own afY(2) edge
                            ' less 2 device units, not at the mouse Y; X is still the mouse X.
                            CScaling.ConvertCoordinates(moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma), False, fX, matTradingChevron(nClicked).afY(2) - 2, fDevX, fUserY)
                            ' The rounded price is written straight into the tag, so the next
                            ' layout places the tag at that price.
                            matTradingChevron(nClicked).fCurrentPrice = COrderUtils.RoundPrice(fUserY, CType(moDP, CNSDPBase).TickSize)
                        Else
                            CScaling.ConvertCoordinates(moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma), False, fX, fY, fDevX, fUserY)
                            matTradingChevron(nClicked).fCurrentPrice = COrderUtils.RoundPrice(fUserY, CType(moDP, CNSDPBase).TickSize)
                        End If

                        mtState.nClicked = nClicked
                        ' Orders and the "T" chevron move the order level and adjust the order
                        ' live. Slots 0 and 1 of other kinds only set the order level. A
                        ' price-based virtual sets the stop level and adjusts the stop. Any other
                        ' kind only gets its price updated.
                        If (matTradingChevron(nClicked).nType = enuChevronTypes.enuOrder Or matTradingChevron(nClicked).nType = enuChevronTypes.enuChevron) Then
                            mtState.fOrderLevel = matTradingChevron(nClicked).fCurrentPrice
                            Me.AdjustOrder(nClicked)
                        ElseIf nClicked = 0 Or nClicked = 1 Then
                            mtState.fOrderLevel = matTradingChevron(nClicked).fCurrentPrice
                        ElseIf matTradingChevron(nClicked).nType = enuChevronTypes.enuVirtual And matTradingChevron(nClicked).bPriceBased Then
                            mtState.fStopLevel = matTradingChevron(nClicked).fCurrentPrice
                            Me.AdjustStop(nClicked)
                        End If
                    End If
                    ' Position and fulcrum tags never set mbDragging, so releasing them counts as
                    ' a click in MouseUp.
                    If nClicked >= 0 AndAlso Not matTradingChevron(nClicked).nType = enuChevronTypes.enuPosition And Not matTradingChevron(nClicked).bFulcrum Then mbDragging = True
                End If
            End If

            Return mbSelected
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Function

    ''' <summary>
    ''' The left button starts a move through AdjustTradingChevron. The right button, outside edit
    ''' mode, opens the chevron menu on a hit tag, except slot 0, when the hit test allows a menu
    ''' for that tag.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As VTBase70.enuMouseButtons, ByVal Shift As VTBase70.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim e As String = String.Empty
        Dim X, Y As Single
        Dim nMouseOver As Integer
        Dim bShowMenu As Boolean

        Try

            If Not mbDrawn Then Return False
            mbSelected = False
            If nButton = enuMouseButtons.enuLeftButton Then
                'need to check if within a trading chevron
                mbSelected = Me.AdjustTradingChevron(fX, fY)
            ElseIf nButton = enuMouseButtons.enuRightButton Then
                ' No menu is offered while the plan is in edit mode.
                If mtState.bEditMode = False Then
                    mbSelected = WithinTradingChevron(fX, fY, False, nMouseOver, bShowMenu)
                    If mbSelected Then
                        ' Slot 0, the initial or close tag, never opens the menu.
                        If nMouseOver <> 0 Then
                            If bShowMenu Then
                                If InitializeChevronMenu(moChevronMenu) Then
                                    ' Converts chart coordinates to the screen coordinates the
                                    ' popup needs.
                                    moPicture.ScaleScreenCoordinates(True, fX, fY, X, Y)
                                    moChevronMenu.Show(New IntPtr(CType(moPicture, INSChart).ChartHandle), X, Y)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return mbSelected

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Function

    ''' <summary>
    ''' Ends a move. After a drag, the first clicked tag's price is committed as an order or stop
    ''' change, or the plan editor opens. After a click without a drag, the tag's own action runs.
    ''' The move state is cleared in both cases.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal Button As VTBase70.enuMouseButtons, ByVal Shift As VTBase70.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim e As String = String.Empty
        Dim bEditPlan As Boolean

        Try

            If Not mbDrawn Then Return False
            If mbMovingTradingChevron Then
                Dim nClicked As Integer = GetClicked()
                ' No drag happened, so this is a click. Slot 0 is excluded by the > 0 test; clicks
                ' on slot 0 are handled in AdjustTradingChevron.
                If Not mbDragging Then
                    If nClicked > 0 Then
                        matTradingChevron(nClicked).bClicked = False
                        If matTradingChevron(nClicked).nType = enuChevronTypes.enuPosition Then
                            ' A spread plan opens the spread's symbol. A position on the chart's
                            ' own exchange switches the chart to the plan's periodicity and
                            ' compression. Otherwise the chart switches its session view for the
                            ' same symbol.
                            If matTradingChevron(nClicked).tSymbolInfo.HasValue Then
                                Dim tSymbolInfo As tSymbol = matTradingChevron(nClicked).tSymbolInfo.Value
                                moOTUtility.ReplaceChart(tSymbolInfo.sSymbol, tSymbolInfo.sCountry, tSymbolInfo.sExchange, tSymbolInfo.nSymbolType, matTradingChevron(nClicked).nPeriodicity, matTradingChevron(nClicked).nCompression)
                            ElseIf StrComp(matTradingChevron(nClicked).sTPExchange, moDP.TradePeriodPC.Exchange, vbTextCompare) = 0 Then
                                moOTUtility.PeriodicityCompression(matTradingChevron(nClicked).nPeriodicity, matTradingChevron(nClicked).nCompression)
                            Else
                                moOTUtility.SwitchSessionsView(CType(moDP, CNSDPBase).Symbol, _
                                                               CType(moDP, CNSDPBase).Country, _
                                                               CType(moDP, CNSDPBase).Exchange, _
                                                               CType(moDP, CNSDPBase).SymbolType)
                            End If
                        ElseIf matTradingChevron(nClicked).nType = enuChevronTypes.enuVirtual Then
                            Me.ShowStopDetails(nClicked)
                        ElseIf matTradingChevron(nClicked).nType = enuChevronTypes.enuOrder Then
                            Me.EditTradePlan(0)
                        ElseIf matTradingChevron(nClicked).bFulcrum Then
                            ' A fulcrum on another timeframe first switches the chart to that
                            ' timeframe; only a click on a fulcrum of the chart's own timeframe
                            ' opens its editor.
                            If Not CType(moDP, CNSDPBase).Periodicity = matTradingChevron(nClicked).nPeriodicity Or Not CType(moDP, CNSDPBase).Compression = matTradingChevron(nClicked).nCompression Then
                                moOTUtility.PeriodicityCompression(matTradingChevron(nClicked).nPeriodicity, matTradingChevron(nClicked).nCompression)
                            Else
                                Me.EditFulcrum(matTradingChevron(nClicked).nFulcrumID)
                            End If
                        End If
                    End If
                Else
                    ' Dropping the initial tag requests plan editing, unless the tag is the close
                    ' button.
                    If matTradingChevron(0).bClicked Then
                        matTradingChevron(0).bClicked = False
                        bEditPlan = Not matTradingChevron(0).bCloseButton
                    Else
                        ' Scans from slot 1 and commits the first clicked tag it finds.
                        For nClicked = 1 To matTradingChevron.Length - 1
                            If matTradingChevron(nClicked).bClicked Then
                                matTradingChevron(nClicked).bClicked = False
                                ' Dropping slot 1 opens the plan editor only when the tag is not a
                                ' fulcrum and no started, uncompleted plan exists.
                                bEditPlan = (nClicked = 1 AndAlso Not matTradingChevron(nClicked).bFulcrum AndAlso Not PlanExists())
                                ' Slots 1 and 2 set the order level and later slots the stop
                                ' level. ReplaceOrder then commits mtState.fOrderLevel, and
                                ' ReplaceStop commits the tag's price together with
                                ' mtState.fStopLevel.
                                If nClicked = 1 Or nClicked = 2 Then
                                    mtState.fOrderLevel = matTradingChevron(nClicked).fCurrentPrice
                                Else
                                    mtState.fStopLevel = matTradingChevron(nClicked).fCurrentPrice
                                End If
                                If matTradingChevron(nClicked).nType = enuChevronTypes.enuOrder Or matTradingChevron(nClicked).nType = enuChevronTypes.enuChevron Then
                                    Me.ReplaceOrder(nClicked)
                                    Exit For
                                ElseIf matTradingChevron(nClicked).nType = enuChevronTypes.enuVirtual Then
                                    Me.ReplaceStop(nClicked)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    mbDragging = False
                End If
                mbMovingTradingChevron = False
                ' The move and click state is cleared after both clicks and drags.
                mtState.nClicked = -1
                If goMouse.Dragging Then goMouse.Dragging = False
            End If
            ' After the editor call, slot 0's price goes back to 0, so InitializeChevrons finds
            ' slot 0 in its initial state on the next Draw.
            If bEditPlan Then
                Me.EditTradePlan(mtState.fOrderLevel)
                matTradingChevron(0).fCurrentPrice = 0
            End If
            ' mbMovingTradingChevron is False on every path that reaches this line, so MouseUp
            ' returns False.
            mbSelected = mbMovingTradingChevron
            Return mbSelected

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Function

    ''' <summary>
    ''' sId is upper-cased before comparison. "Apply Trade Plan" and "Orders" both open the plan
    ''' editor, and "Close Position" and "Cancel Order(s)" share one id, so both close.
    ''' </summary>
    Private Sub moChevronMenu_Click(ByVal sParentId As String, ByVal sId As String) Handles moChevronMenu.Click
        Dim e As String = String.Empty
        Try
            Select Case UCase$(sId)
                Case "MNUCLOSEPOSITION"
                    Me.ClosePosition()
                Case "MNUAPPLYTRADEPLAN"
                    Me.EditTradePlan(0)
                Case "MNUUNAPPLYTRADEPLAN"
                    Me.UnapplyTradePlan()
                Case "MNUEDITTRADEPLAN"
                    Me.EditTradePlan(0)
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the width the tag column needs: for each unclipped tag, the overlap-list length
    ''' times 18 plus 18, keeping the largest. The list always carries one free slot, so a tag with
    ''' no overlaps gives 1*18+18 = 36 and a tag with two overlaps gives 3*18+18 = 72. Returns 0
    ''' when a guard fails or Mode equals MIN_CHEVRON_HEIGHT.
    ''' </summary>
    Friend Function ChevronAreaWidth() As Integer
        Dim j As Integer

        If moPicture Is Nothing Then Exit Function
        If moDP Is Nothing Then Exit Function
        'if no dp then hide this plot.
        If CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Function
        If moTradePlanManager Is Nothing Then Exit Function

        If moOTUtility.Mode <> MIN_CHEVRON_HEIGHT Then
            If TypeOf moPicture.GetGraphFont Is stdole.IFont Then
                CType(moPicture.GetGraphFont, stdole.IFont).Clone(moFont)
                moFont.Size = FONT_SIZE
            End If
            ' Needed before InitializeChevrons, because ClipTradingChevron reads mnHeight during
            ' the layout that call performs.
            mnHeight = TextHeight("AB") + 2 * mfOnePixelSizeY

            Dim nChevronWidth As Integer
            Dim top As TypeTradingChevron
            Dim tStateInfo As ITradePlan.TypeTradePlanState = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), mtState.fOrderLevel)

            Me.InitializeChevrons(tStateInfo)
            For Each top In matTradingChevron
                If top.anOverlapPairs IsNot Nothing AndAlso top.anOverlapPairs.Length > 0 AndAlso Not top.bClipped Then
                    nChevronWidth = top.anOverlapPairs.Length * 18 + 18
                    If nChevronWidth > j Then
                        j = nChevronWidth
                    End If
                End If
            Next

            ' InitializeChevrons grows the stacking reserves, so they are reset here, as Draw
            ' resets them.
            mnMaxHeightTop = 0
            mnMaxHeightBottom = 0
            Return j
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the tag table for the current state. It captures the picture's metrics, trims the
    ''' table to slots 0 and 1, and decides whether slot 0 is in its initial state.
    ''' InitializeTradingChevrons and InitializeFulcrumChevrons then fill and append the slots.
    ''' </summary>
    Private Sub InitializeChevrons(ByVal tStateInfo As ITradePlan.TypeTradePlanState)
        If moPicture Is Nothing Then Exit Sub
        Dim dLastClose As Double
        Dim dLastDate As Date
        Dim fInitialPrice As Single
        Dim i As Integer
        Dim nLastRecord As Integer
        Dim bInitial As Boolean
        If moDP Is Nothing OrElse CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Sub
        If moTradePlanManager Is Nothing Then Exit Sub
        ' Resets the picture's draw scale, line style and width before the layout calls draw
        ' anything.
        moPicture.DrawScale = 0
        moPicture.LineStyle = enuLineStyle.enuLineStyleTransparent
        moPicture.LineWidth = 1
        moDataManager.GetLastBarInfo(CType(moDP, CNSDPBase), nLastRecord, dLastDate, dLastClose)
        Dim nTBORightDate As Integer = moPicture.RightTBO

        ' Keeps only slots 0 and 1 with their contents (Preserve), so slot 0's dragged price
        ' survives while everything appended last time is dropped. Both remaining slots are then
        ' marked unavailable until they are reassigned.
        ReDim Preserve matTradingChevron(1)

        For i = 0 To matTradingChevron.Length - 1
            matTradingChevron(i).bAvailable = False
        Next

        mnColorBackground = moPicture.BackColor
        mfOnePixelSizeX = moPicture.OnePixelSizeX
        mfOnePixelSizeY = moPicture.OnePixelSizeY

        mbScaleAtLeft = moPicture.PriceScalePosition = enuPriceScalePosition.enuPriceScaleLeft
        Dim fOriginX As Single
        Dim fOriginY As Single
        Dim fWidth As Single
        Dim fHeight As Single
        moPicture.GetScaleInfo(enuScaleBoundaries.enuScaleBoundaryData, False, fOriginX, fOriginY, fWidth, fHeight)
        Dim fY01 As Single = fOriginY
        Dim fY02 As Single = fOriginY + fHeight
        Dim fXInitial As Single
        ' Converts the data area's fOriginY + fHeight edge to a price, used as the threshold for
        ' the initial test below.
        CScaling.ConvertCoordinates(moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma), False, 0, fY02, fXInitial, fInitialPrice)

        ' Slot 0 counts as initial when its price is about zero, as after MouseUp resets it, or
        ' not above the price at that edge. Otherwise it was dragged into the chart, and
        ' InitializeTradingChevrons moves the "T" tag to slot 1.
        bInitial = (Math.Abs(matTradingChevron(0).fCurrentPrice) < 1.0E-05!) Or (matTradingChevron(0).fCurrentPrice <= fInitialPrice)

        InitializeTradingChevrons(bInitial, tStateInfo, nTBORightDate, dLastClose)
        InitializeFulcrumChevrons(tStateInfo)

    End Sub

    ''' <summary>
    ''' Opens the editor of an active plan for the chart's symbol. When no plan is active and the
    ''' state is not completed, it creates a plan at the last bar with a buy action at fPrice.
    ''' Manager errors are shown only when the manager returns some text.
    ''' </summary>
    Private Sub EditTradePlan(ByVal fPrice As Single)
        If moPicture Is Nothing Then Exit Sub
        If moDP Is Nothing Then Exit Sub
        'if no dp then hide this plot.
        If CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Sub
        Dim NullifyingDate As Date
        Dim NullifyingClose As Double
        Dim nNullifyingRecord As Integer
        If moTradePlanManager Is Nothing Then
            MsgBox(TL("No broker is connected, please connect to a broker before trying to edit a Trade Plan."), MsgBoxStyle.Information, TL("Could not create or edit Trade Plan!"))
            Exit Sub
        End If

        Dim errString As String
        If moTradePlanManager.HasActiveTradePlan(CType(moDP, CNSDPBase).Symbol, _
                                                 CType(moDP, CNSDPBase).Country, _
                                                 CType(moDP, CNSDPBase).Exchange, _
                                                 CType(moDP, CNSDPBase).SymbolType) Then
            If Not moTradePlanManager.EditTradePlan(CType(moDP, CNSDPBase), fPrice, errString) _
            AndAlso Len(errString) > 0 Then
                MsgBox(errString, MsgBoxStyle.Information, TL("Could not edit Trade Plan!"))
            End If
        Else
            ' No plan is created while the state reports a completed plan; the call then does
            ' nothing.
            If Not moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), mtState.fOrderLevel).bCompleted Then
                moDataManager.GetLastBarInfo(CType(moDP, CNSDPBase), nNullifyingRecord, NullifyingDate, NullifyingClose)
                If Not moTradePlanManager.CreateTradePlan(CType(moDP, CNSDPBase), nNullifyingRecord, fPrice, IOrder.enuOrderAction.enuBuy, moOTUtility.ProfileName, True, errString) Then
                    If Len(errString) > 0 Then
                        MsgBox(errString, MsgBoxStyle.Information, TL("Could not create or edit Trade Plan!"))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks the manager to remove the plan from the chart's symbol; a message appears only when the
    ''' manager returns error text.
    ''' </summary>
    Private Sub UnapplyTradePlan()
        If moPicture Is Nothing Then Exit Sub
        If moDP Is Nothing Then Exit Sub
        'if no dp then hide this plot.
        If CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Sub
        Dim errString As String
        If moTradePlanManager Is Nothing Then
            MsgBox(TL("No broker is connected, please connect to a broker before trying to unapply a trade plan."), MsgBoxStyle.Information, TL("Could not edit position!"))
            Exit Sub
        End If
        If Not moTradePlanManager.UnapplyTradePlan(CType(moDP, CNSDPBase).Symbol, _
                                                   CType(moDP, CNSDPBase).Country, _
                                                   CType(moDP, CNSDPBase).Exchange, _
                                                   CType(moDP, CNSDPBase).SymbolType, errString) Then
            If Len(errString) > 0 Then
                MsgBox(errString, MsgBoxStyle.Information, TL("Could not unapply trade plan!"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Live order change during a drag. It applies only to an active or edited plan that is not
    ''' completed; ReplaceOrder makes the final change on mouse-up.
    ''' </summary>
    Private Sub AdjustOrder(ByVal nIndex As Integer)
        If moPicture Is Nothing Then Exit Sub
        Dim tInfo As ITradePlan.TypeTradePlanState

        If moTradePlanManager Is Nothing Then Exit Sub
        tInfo = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), mtState.fOrderLevel)
        If tInfo.bCompleted Then Exit Sub
        If Not (tInfo.bActive Or tInfo.bEditMode) Then Exit Sub

        moTradePlanManager.AdjustOrder(CType(moDP, CNSDPBase), matTradingChevron(nIndex).nStep, _
                                        matTradingChevron(nIndex).nCondition, _
                                        matTradingChevron(nIndex).nOrder, _
                                        mtState.fOrderLevel, _
                                        matTradingChevron(nIndex).bThreshold)
    End Sub

    ''' <summary>
    ''' Commits the dragged order level for the tag's step, condition and order index. On failure,
    ''' it shows the manager's reason when there is one.
    ''' </summary>
    Private Sub ReplaceOrder(ByVal nIndex As Integer)
        If moPicture Is Nothing Then Exit Sub
        If moTradePlanManager Is Nothing Then Exit Sub
        Dim tInfo As ITradePlan.TypeTradePlanState
        Dim errString As String
        tInfo = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), mtState.fOrderLevel)
        If tInfo.bCompleted Then Exit Sub
        If Not (tInfo.bActive Or tInfo.bEditMode) Then Exit Sub

        If Not moTradePlanManager.ReplaceOrder(CType(moDP, CNSDPBase), matTradingChevron(nIndex).nStep, _
                                                                    matTradingChevron(nIndex).nCondition, _
                                                                    matTradingChevron(nIndex).nOrder, _
                                                                    mtState.fOrderLevel, _
                                                                    matTradingChevron(nIndex).bThreshold, _
                                                                    errString) AndAlso Len(errString) > 0 Then
            MsgBox(TL("Replace order failed for the following reason:") & vbNewLine & TL(errString), MsgBoxStyle.Information, TL("Replace Order Failed"))
        End If

    End Sub
    ''' <summary>
    ''' Asks the manager to close the plan for the chart's symbol, then clears both levels and the
    ''' click, hover and edit state whether or not the close succeeded.
    ''' </summary>
    Private Sub ClosePosition()
        Dim errString As String
        If moTradePlanManager Is Nothing Then Exit Sub
        If Not moTradePlanManager.CloseTradePlan(CType(moDP, CNSDPBase).Symbol, _
                                                   CType(moDP, CNSDPBase).Country, _
                                                   CType(moDP, CNSDPBase).Exchange, _
                                                   CType(moDP, CNSDPBase).SymbolType, errString) Then
            If Len(errString) > 0 Then
                MsgBox(errString, MsgBoxStyle.Information, TL("Could not close position!"))
            End If
        End If
        mtState.fOrderLevel = 0.0
        mtState.fStopLevel = 0.0
        mtState.nClicked = -1
        mtState.nMouseOver = -1
        mtState.bEditMode = False
    End Sub
    ''' <summary>
    ''' Live stop change during a drag, passing the tag's own price and the stop level; the same
    ''' plan-state conditions apply as in AdjustOrder.
    ''' </summary>
    Private Sub AdjustStop(ByVal nIndex As Integer)
        If moPicture Is Nothing Then Exit Sub
        Dim tInfo As ITradePlan.TypeTradePlanState

        If moTradePlanManager Is Nothing Then Exit Sub
        tInfo = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), mtState.fOrderLevel)
        If tInfo.bCompleted Then Exit Sub
        If Not (tInfo.bActive Or tInfo.bEditMode) Then Exit Sub

        moTradePlanManager.AdjustStop(CType(moDP, CNSDPBase), matTradingChevron(nIndex).nStep, _
                                      matTradingChevron(nIndex).nCondition, _
                                      matTradingChevron(nIndex).bThreshold, _
                                      matTradingChevron(nIndex).fCurrentPrice, _
                                      mtState.fStopLevel)

    End Sub

    ''' <summary>
    ''' Commits a dragged stop. A rejection shows the manager's text when there is any.
    ''' </summary>
    Private Sub ReplaceStop(ByVal nIndex As Integer)
        If moPicture Is Nothing Then Exit Sub
        Dim tInfo As ITradePlan.TypeTradePlanState
        Dim errString As String

        If moTradePlanManager Is Nothing Then Exit Sub
        tInfo = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), mtState.fOrderLevel)
        If tInfo.bCompleted Then Exit Sub
        If Not (tInfo.bActive Or tInfo.bEditMode) Then Exit Sub

        If Not moTradePlanManager.ReplaceStop(CType(moDP, CNSDPBase), matTradingChevron(nIndex).nStep, _
                                          matTradingChevron(nIndex).nCondition, _
                                          matTradingChevron(nIndex).bThreshold, _
                                          matTradingChevron(nIndex).fCurrentPrice, _
                                          mtState.fStopLevel, errString) Then
            If Len(errString) > 0 Then
                MsgBox(errString, MsgBoxStyle.Information, TL("Invalid Stop Adjustment"))
            End If
            ' A rejected stop also ends the move, so the tag is laid out from the plan state again
            ' on the next Draw.
            mbMovingTradingChevron = False
            mtState.nClicked = -1
        End If

    End Sub

    ''' <summary>
    ''' Shows stop details only for a tag that is still available in the current layout.
    ''' </summary>
    Private Sub ShowStopDetails(ByVal nIndex As Integer)
        If moPicture Is Nothing Then Exit Sub
        If matTradingChevron(nIndex).bAvailable Then
            moTradePlanManager.ShowStopDetails(CType(moDP, CNSDPBase), matTradingChevron(nIndex).nStep, _
                                                matTradingChevron(nIndex).nCondition)
        End If
    End Sub

    ''' <summary>
    ''' Starts a move on left-button down. A hit marks the tag clicked and sets
    ''' mbMovingTradingChevron, and a miss clears it. On slot 0, the close button closes the
    ''' position and returns False without starting a move; otherwise a completed plan is cleared
    ''' before the move starts. Does nothing while a move is already in progress.
    ''' </summary>
    Private Function AdjustTradingChevron(ByVal fX As Single, ByVal fY As Single) As Boolean
        If moPicture Is Nothing Then Exit Function
        Dim tInfo As ITradePlan.TypeTradePlanState
        If Not mbMovingTradingChevron Then
            Dim fBottom, fTop As Single
            fBottom = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
            fTop = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY

            Dim nClickedType As Integer
            Dim nClickedX As Boolean
            If WithinTradingChevron(fX, fY, True, nClickedType, nClickedX) Then
                If nClickedType = enuChevronTypes.enuInitial Then
                    If Not moTradePlanManager Is Nothing And Not moDP Is Nothing Then
                        If matTradingChevron(nClickedType).bCloseButton Then
                            Me.ClosePosition()
                            Return False
                        Else
                            ' The state is queried at slot 1's price.
                            tInfo = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), matTradingChevron(1).fCurrentPrice)
                            If tInfo.bCompleted Then
                                moTradePlanManager.ClearCompletedPlan(CType(moDP, CNSDPBase).Symbol, _
                                                          CType(moDP, CNSDPBase).Country, _
                                                          CType(moDP, CNSDPBase).Exchange, _
                                                          CType(moDP, CNSDPBase).SymbolType)
                            End If
                        End If
                    End If
                End If
                mbMovingTradingChevron = True
            Else
                mbMovingTradingChevron = False

            End If
        End If
        Return mbMovingTradingChevron

    End Function

    Private Sub EditFulcrum(ByVal nFulcrumID As Integer)
        If moPicture Is Nothing Then Exit Sub
        Dim Symbol As INSSymbol
        If moOTUtility.GetSymbolInfo(CType(moDP, CNSDPBase).Symbol, CType(moDP, CNSDPBase).Country, Symbol) Then
            moTradePlanManager.FulcrumManager.EditFulcrum(nFulcrumID, Symbol, CType(moDP, CNSDPBase), moOTUtility.ProfileName)
        End If
    End Sub
    ''' <summary>
    ''' Hit test over price-based, available tags in slot order, stopping at the first hit. A point
    ''' counts when its X lies between the shoulder (afX(0) plus 4 pixels) and afX(2), and its Y
    ''' lies strictly between afY(4) and afY(2). With bUpdate, every click flag is cleared first and
    ''' the hit tag is marked. nClickedType starts at 0; bShowMenu is written only on a hit.
    ''' </summary>
    Private Function WithinTradingChevron(ByVal fCurrentX As Single, ByVal fCurrentY As Single, ByVal bUpdate As Boolean, ByRef nClickedType As Integer, ByRef bShowMenu As Boolean) As Boolean
        Dim i As Integer = 0
        Dim bReturn As Boolean
        Dim bScaleAndCloseButtonCase As Boolean
        nClickedType = 0

        If bUpdate Then
            For i = 0 To matTradingChevron.Length - 1
                matTradingChevron(i).bClicked = False
            Next
        End If

        i = 0
        Do While i <= matTradingChevron.Length - 1 And Not bReturn
            If Not matTradingChevron(i).afX Is Nothing And Not matTradingChevron(i).afY Is Nothing Then
                'do we bother to check if the initial one is within bounds?
                If matTradingChevron(i).bPriceBased And matTradingChevron(i).bAvailable Then
                    If fCurrentX >= matTradingChevron(i).afX(0) + (4 * mfOnePixelSizeX) And _
                        fCurrentX <= matTradingChevron(i).afX(2) And _
                        fCurrentY < matTradingChevron(i).afY(2) And _
                        fCurrentY > matTradingChevron(i).afY(4) Then

                        bScaleAndCloseButtonCase = True
                        bReturn = True
                        nClickedType = i
                        ' The menu is refused for spread tags, for fulcrums, and for tags whose
                        ' trade-period exchange differs from the chart's.
                        bShowMenu = Not (matTradingChevron(i).tSymbolInfo.HasValue OrElse matTradingChevron(i).bFulcrum OrElse _
                           (Not matTradingChevron(i).sTPExchange Is Nothing AndAlso _
                            Not StrComp(matTradingChevron(i).sTPExchange, moDP.TradePeriodPC.Exchange, vbTextCompare) = 0))

                        If bUpdate Then matTradingChevron(i).bClicked = True
                    End If
                End If
            End If
            i = i + 1
        Loop
        If mbScaleAtLeft Then
            Return bScaleAndCloseButtonCase
        Else
            Return bReturn
        End If
    End Function

    ''' <summary>
    ''' Hit test for the boxes DrawNonPriceStops lays out, using the 2-point rectangle that method
    ''' stored in afX/afY; Y must lie strictly inside.
    ''' </summary>
    Private Function WithinNonPriceStop(ByVal fX As Single, ByVal fY As Single) As Boolean
        Dim i As Integer = 0
        Dim bReturn As Boolean
        Do While i <= matTradingChevron.Length - 1 And Not bReturn
            If Not matTradingChevron(i).afX Is Nothing And Not matTradingChevron(i).afY Is Nothing Then
                'do we bother to check if the initial one is within bounds?
                If Not matTradingChevron(i).bPriceBased Then
                    If fX >= matTradingChevron(i).afX(0) And _
                        fX <= matTradingChevron(i).afX(1) And _
                        fY < matTradingChevron(i).afY(1) And _
                        fY > matTradingChevron(i).afY(0) Then

                        bReturn = True
                    End If
                End If
            End If
            i = i + 1
        Loop

        Return bReturn
    End Function

    ''' <summary>
    ''' Fills matStepRecord from the plan's step bars and draws each visible step's marker as two
    ''' vertical segments. One runs from the fTop edge to one pixel past the bar's low, the other
    ''' from the fBottom edge to one pixel past its high, leaving the bar itself clear.
    ''' </summary>
    Private Sub SetStepInfo(ByRef tStateInfo As ITradePlan.TypeTradePlanState, ByVal nTBORightDate As Integer)
        If moPicture Is Nothing Then Exit Sub
        If moTemplate Is Nothing Then Exit Sub
        If tStateInfo.nNumSteps = 0 Then Exit Sub

        ReDim matStepRecord(tStateInfo.nNumSteps)
        Dim i As Integer
        Dim fXPos As Single
        Dim fNullifyingRecordXPos As Single
        Dim fUserY As Single
        Dim fBottom, fTop As Single
        Dim nColor As Integer
        ' The marker colour comes from the template's "ColorTPMarkersBrokerage" setting, white by
        ' default, with the alpha bits forced on.
        nColor = VTUtility70.CUtility.ReverseColor(moTemplate.GetDisplaySettings().LineColor("ChartOptions", "ColorTPMarkersBrokerage", Drawing.Color.White.ToArgb)) Or &HFF000000
        fTop = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
        fBottom = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
        For i = 0 To tStateInfo.nNumSteps - 1
            matStepRecord(i).nRecNum = tStateInfo.anStepRecs(i)
            matStepRecord(i).bLastOrder = (i = tStateInfo.nNumSteps - 1)
        Next

        For i = 0 To tStateInfo.nNumSteps - 2
            ' Every step except the last is drawn only when its bar exists and is not right of the
            ' last visible bar (nTBORightDate); otherwise its bDrawn is False.
            If matStepRecord(i).nRecNum >= 0 And matStepRecord(i).nRecNum < CType(moDP, CNSDPBase).NumRec _
            And matStepRecord(i).nRecNum <= CType(moDP, COTDPBase).FindRecordByTBO(nTBORightDate) Then
                CScaling.ConvertCoordinates(moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData), True, CType(moDP, COTDPBase).TBO(matStepRecord(i).nRecNum), 0, fXPos, fUserY)
                If moPicture.WithinArea(enuScaleBoundaries.enuScaleBoundaryData, fXPos, fTop, False) Then
                    moPicture.Line(0, fXPos, fTop, fXPos, moPicture.YUserToDev(CType(moDP, CNSDPBase).Low(matStepRecord(i).nRecNum), enuScaleBoundaries.enuScaleBoundaryData) + mfOnePixelSizeY, nColor)
                    moPicture.Line(0, fXPos, fBottom, fXPos, moPicture.YUserToDev(CType(moDP, CNSDPBase).High(matStepRecord(i).nRecNum), enuScaleBoundaries.enuScaleBoundaryData) - mfOnePixelSizeY, nColor)
                End If
                matStepRecord(i).fXPos = fXPos
                matStepRecord(i).bDrawn = True
            Else
                matStepRecord(i).bDrawn = False
            End If

        Next
        ' The last step has its own rule, because the connector line from a tag starts at it.
        If matStepRecord(tStateInfo.nNumSteps - 1).nRecNum >= 0 And _
            matStepRecord(tStateInfo.nNumSteps - 1).nRecNum <= CType(moDP, CNSDPBase).NumRec _
            And matStepRecord(tStateInfo.nNumSteps - 1).nRecNum <= CType(moDP, COTDPBase).FindRecordByTBO(nTBORightDate) Then
            CScaling.ConvertCoordinates(moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData), True, CType(moDP, COTDPBase).TBO(matStepRecord(tStateInfo.nNumSteps - 1).nRecNum), 0, fXPos, fUserY)
            ' nTBORightDate is the last visible bar's TBO, so its X is the right end of the view.
            CScaling.ConvertCoordinates(moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData), True, nTBORightDate, 0, fNullifyingRecordXPos, fUserY)
            Dim fOrX As Single = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginX
            ' Drawn only when the right end of the view is at or past the step's X and the step
            ' lies inside the data area.
            If fNullifyingRecordXPos >= fXPos And moPicture.WithinArea(enuScaleBoundaries.enuScaleBoundaryData, fXPos, fTop, False) Then
                ' After the loop, i equals nNumSteps - 1, even when the loop ran zero times, so
                ' matStepRecord(i) is the last step's record.
                moPicture.Line(0, fXPos, fTop, fXPos, moPicture.YUserToDev(CType(moDP, CNSDPBase).Low(matStepRecord(i).nRecNum), enuScaleBoundaries.enuScaleBoundaryData) + mfOnePixelSizeY, nColor)
                moPicture.Line(0, fXPos, fBottom, fXPos, moPicture.YUserToDev(CType(moDP, CNSDPBase).High(matStepRecord(i).nRecNum), enuScaleBoundaries.enuScaleBoundaryData) - mfOnePixelSizeY, nColor)
                matStepRecord(tStateInfo.nNumSteps - 1).bDrawn = True
            Else
                ' A step off-screen to the left has its X pulled to the data area's origin and
                ' bDrawn set to True, so DrawTradingChevron can still run the connecting line from
                ' the left edge. A step to the right of the origin that fails the test stays
                ' undrawn.
                If fXPos < fOrX Then
                    fXPos = fOrX
                End If
                matStepRecord(tStateInfo.nNumSteps - 1).bDrawn = (fXPos = fOrX)
            End If
            matStepRecord(tStateInfo.nNumSteps - 1).fXPos = fXPos
        Else
            matStepRecord(tStateInfo.nNumSteps - 1).bDrawn = False
        End If

    End Sub

    ''' <summary>
    ''' True only for a plan that has started and has not completed.
    ''' </summary>
    Private Function PlanExists() As Boolean
        Dim t As ITradePlan
        If moPicture Is Nothing Then Exit Function
        t = moTradePlanManager.TradePlan(CType(moDP, CNSDPBase).Symbol, _
                                         CType(moDP, CNSDPBase).Country, _
                                         CType(moDP, CNSDPBase).Exchange, _
                                         CType(moDP, CNSDPBase).SymbolType)
        If t Is Nothing OrElse Not t.Started OrElse t.Completed Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Returns the lowest slot whose bClicked flag is set, or -1 when no slot is clicked.
    ''' </summary>
    Private Function GetClicked() As Integer
        Dim i, nClicked As Integer

        i = 0
        nClicked = -1
        Do While i <= matTradingChevron.Length - 1 And nClicked < 0
            If matTradingChevron(i).bClicked Then
                nClicked = i
            Else
                nClicked = -1
            End If
            i = i + 1
        Loop
        Return nClicked
    End Function

    ''' <summary>
    ''' Fills slots 0 and 1 and appends virtual, threshold, order and bracket-stop tags from the
    ''' plan state, choosing each tag's fill and text colour. There are three cases: a plan on the
    ''' chart's own timeframe, a plan on another timeframe (one summary position tag), and no plan
    ''' (the draggable "T" tag).
    ''' </summary>
    Private Sub InitializeTradingChevrons(ByVal bInitial As Boolean, ByVal tStateInfo As ITradePlan.TypeTradePlanState, ByVal nTBORightDate As Integer, ByVal dLastClose As Double)
        'main sub to set up drawings.
        Dim nLossTypeTextColor, nProfitTypeTextColor As Integer
        Dim nNullifyingCtrlColor, nPositionCtrlColor As Integer
        Dim nInitialColor, nOrderColor, nWhite As Integer
        Dim nTextColor, nCtrlColor As Integer
        Dim nChevronType As enuChevronTypes
        Dim fVolma As Single
        Dim i, nVirtual As Integer
        Dim bHasPlan As Boolean
        Dim period As VTUtility70.CPeriod

        period = New VTUtility70.CPeriod

        ' Every colour built in this method carries the &HFF000000 bits and is therefore negative
        ' as an Integer; nWhite is -1, with all bits set.
        nInitialColor = &HFFFF Or &HFF000000
        nOrderColor = &HFF6600 Or &HFF000000

        ' The loss colour is 208 in the low byte on a background whose low byte is above 128, and
        ' 255 otherwise.
        If (mnColorBackground And 255) > 128 Then
            nLossTypeTextColor = 208
        Else
            nLossTypeTextColor = 255
        End If
        nLossTypeTextColor = nLossTypeTextColor Or &HFF000000
        ' (x Or 0) > 0 is just x > 0: a positive background colour gets a black nullifying control
        ' colour, and any other background gets a white one.
        If (mnColorBackground Or 0) > 0 Then
            nNullifyingCtrlColor = 0 'black
        Else
            nNullifyingCtrlColor = &HFFFFFF 'white
        End If
        nNullifyingCtrlColor = nNullifyingCtrlColor Or &HFF000000
        ' Masked with &HFF00, a value above 32768 means the background's second byte is above
        ' &H80; that picks which of the two profit colours is used.
        If (mnColorBackground And &HFF00) > 32768 Then
            nProfitTypeTextColor = 49152 'green
        Else
            nProfitTypeTextColor = 65280
        End If
        nProfitTypeTextColor = nProfitTypeTextColor Or &HFF000000

        nWhite = -1

        period.Periodicity = tStateInfo.nPeriodicity
        period.Compression = tStateInfo.nCompression

        ' A plan counts when it has at least one virtual or order, or when the state is in
        ' position.
        bHasPlan = Not (tStateInfo.nNumVirtuals <= 0 AndAlso tStateInfo.nNumOrders <= 0 AndAlso Not tStateInfo.bInPosition)

        Dim sDescription As String
        If bHasPlan Then
            mtState.bEditMode = tStateInfo.bEditMode
            ' Adds to mnNonPriceConditions; DrawNonPriceStops resets the count after drawing.
            CalcNonPriceConditions(tStateInfo)

            ' Full detail is shown only when the plan's periodicity and compression match the
            ' chart's; otherwise a single summary position tag is shown.
            If CType(moDP, CNSDPBase).Periodicity = tStateInfo.nPeriodicity And CType(moDP, CNSDPBase).Compression = tStateInfo.nCompression Then
                ' SetStepInfo also draws the step markers, so markers appear only when the
                ' timeframes match.
                SetStepInfo(tStateInfo, nTBORightDate)
                ' A completed plan without a position hides its order tags by filling them with
                ' the background colour.
                If tStateInfo.bCompleted And Not tStateInfo.bPosition Then
                    nOrderColor = mnColorBackground Or &HFF000000
                Else
                    If tStateInfo.bActive Then
                        ' An active plan that is not a spread plan turns slot 0 into the "C" close
                        ' button, which AdjustTradingChevron handles on click.
                        If Not tStateInfo.bHasSpreadPlan Then SetTypeInfo(0, 0, 0, 0, 0, "C", True, enuChevronTypes.enuInitial, nOrderColor, nWhite, True, False, -1, False, -1, True, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                    End If
                    If Not (tStateInfo.bActive AndAlso tStateInfo.bInPosition) Then
                        If Not tStateInfo.bEditMode AndAlso Not tStateInfo.bPosition Then nOrderColor = nWhite
                    End If
                End If

                'background color same as component calculation.
                nPositionCtrlColor = TIIf(Not (Not tStateInfo.bCompleted AndAlso tStateInfo.bInPosition OrElse (tStateInfo.bEditMode OrElse tStateInfo.bPosition)), nNullifyingCtrlColor, nWhite)

                If tStateInfo.bOptionsOnly Then
                    ' At this point the table has only slots 0 and 1, so Length - 1 puts the
                    ' options or position tag in slot 1.
                    SetTypeInfo(matTradingChevron.Length - 1, tStateInfo.fUnderlyerLevel, 0, 0, 0, "OPT", True, enuChevronTypes.enuChevron, nOrderColor, nPositionCtrlColor, True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                ElseIf tStateInfo.bPosition Then
                    ' Spread plans are labelled "SP" and store the spread's symbol in the slot, so
                    ' MouseUp can open that chart.
                    SetTypeInfo(matTradingChevron.Length - 1, tStateInfo.fUnderlyerLevel, 0, 0, 0, TIIf(tStateInfo.bHasSpreadPlan, "SP", "P"), True, enuChevronTypes.enuPosition, nOrderColor, nPositionCtrlColor, True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                    If tStateInfo.bHasSpreadPlan Then
                        matTradingChevron(matTradingChevron.Length - 1).tSymbolInfo = tStateInfo.tSymbolInfo
                    End If
                End If

                ' Each virtual appends one slot, plus one more when its threshold is above 0; the
                ' threshold's parent is the virtual's slot just before it.
                For nVirtual = 0 To tStateInfo.nNumVirtuals - 1
                    ReDim Preserve matTradingChevron(matTradingChevron.Length + 1 - 1)
                    Dim tVirtual As ITradePlan.TypeTradePlanStateVirtual = tStateInfo.atVirtuals(nVirtual)
                    ' Colour rule for virtuals: the loss or profit colour when the plan is active
                    ' or edited, not completed, and either in position with this virtual active or
                    ' in edit mode; white for other uncompleted cases; the background colour,
                    ' which makes the tag invisible, for a completed plan.
                    If (tStateInfo.bActive OrElse tStateInfo.bEditMode) Then
                        If Not tStateInfo.bCompleted Then
                            If tStateInfo.bInPosition AndAlso tVirtual.bActive Then

                            ElseIf Not tStateInfo.bEditMode Then
                                nTextColor = nWhite
                                GoTo CheckNextVal
                            End If
                            If tVirtual.bLossType Then
                                nTextColor = nLossTypeTextColor
                            Else
                                nTextColor = nProfitTypeTextColor
                            End If
                            GoTo CheckNextVal
                        End If
                    End If
                    If tStateInfo.bCompleted Then
                        nTextColor = mnColorBackground Or &HFF000000   'make it the same color as the background so it disappears
                    Else
                        nTextColor = nWhite
                    End If

CheckNextVal:
                    ' Control colour: nullifying for completed plans and for inactive virtuals
                    ' outside edit mode. Otherwise, since every text colour here is negative, the
                    ' > 0 test never holds, so only white text (-1) gets the opaque black control
                    ' colour and every other colour gets white.
                    If tStateInfo.bCompleted OrElse (Not tVirtual.bActive AndAlso Not tStateInfo.bEditMode) Then
                        nCtrlColor = nNullifyingCtrlColor
                    Else
                        If (nTextColor Or 0) > 0 _
                        Or nTextColor = nWhite Then
                            nCtrlColor = &HFF000000
                        Else
                            nCtrlColor = nWhite
                        End If
                    End If

                    ' The value held in nTextColor is passed as the fill colour, and nCtrlColor as
                    ' the text colour.
                    SetTypeInfo(matTradingChevron.Length - 1, _
                                tVirtual.fCurrentLevel, _
                                tVirtual.nStepIndex, _
                                tVirtual.nConditionIndex, -1, _
                                tVirtual.sAbbreviation, _
                                tVirtual.bPriceBased, _
                                enuChevronTypes.enuVirtual, _
                                nTextColor, _
                                nCtrlColor, _
                                True, False, -1, False, -1, False, tVirtual.bHideFlag, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)

                    If tVirtual.fCurrentThreshold > 0 Then
                        ReDim Preserve matTradingChevron(matTradingChevron.Length + 1 - 1)
                        SetTypeInfo(matTradingChevron.Length - 1, _
                                    tVirtual.fCurrentThreshold, _
                                    tVirtual.nStepIndex, _
                                    tVirtual.nConditionIndex, -1, _
                                    "TH", _
                                    tVirtual.bPriceBased, _
                                    enuChevronTypes.enuVirtual, _
                                    nTextColor, _
                                    nCtrlColor, _
                                    True, True, matTradingChevron.Length - 1 - 1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                    End If
                Next

                ' Orders follow the same colour scheme: the entry order uses the order colour, and
                ' exits are split by stop type into the loss or profit colour. An order counts as
                ' live when it is submitted in position or the plan is in edit mode.
                For i = 0 To tStateInfo.nNumOrders - 1
                    'need to pull in ordernum, step, and condition number to call functions
                    'need to set each of the values
                    ReDim Preserve matTradingChevron(matTradingChevron.Length + 1 - 1)
                    'match color for order.
                    Dim tOrder As ITradePlan.TypeTradePlanStateOrder = tStateInfo.atOrders(i)
                    If tStateInfo.bActive OrElse tStateInfo.bEditMode Then
                        If Not tStateInfo.bCompleted Then
                            If (tStateInfo.bInPosition AndAlso tOrder.bSubmitted) Or tStateInfo.bEditMode Then
                                If tOrder.bEntry Then
                                    nTextColor = nOrderColor
                                Else
                                    If COrderUtils.IsStopOrder((tOrder.nOrderType)) Then
                                        nTextColor = nLossTypeTextColor
                                    Else
                                        nTextColor = nProfitTypeTextColor
                                    End If
                                End If
                            Else
                                nTextColor = nWhite
                            End If
                            GoTo CheckNextOrd
                        End If
                    End If

                    If tStateInfo.bCompleted Then
                        nTextColor = mnColorBackground Or &HFF000000 'make it the same color as the background so it disappears
                    Else
                        nTextColor = nWhite
                    End If
CheckNextOrd:

                    ' Nullifying control colour for completed plans and for orders that are
                    ' neither submitted nor being edited.
                    If tStateInfo.bCompleted OrElse Not (tOrder.bSubmitted OrElse tStateInfo.bEditMode) Then
                        nCtrlColor = nNullifyingCtrlColor
                    Else
                        If (nTextColor Or 0) > 0 Or nTextColor = nWhite Then
                            nCtrlColor = &HFF000000
                        Else
                            nCtrlColor = nWhite
                        End If
                    End If
                    ' Limit orders are placed at their limit level, and all other orders at their
                    ' stop level.
                    If COrderUtils.IsLimitOrder(tOrder.nOrderType) Then
                        fVolma = tOrder.fLimitLevel
                    Else
                        fVolma = tOrder.fStopLevel
                    End If

                    SetTypeInfo(matTradingChevron.Length - 1, _
                                fVolma, _
                                tOrder.nStepIndex, _
                                tOrder.nConditionIndex, _
                                tOrder.nOrderIndex, _
                                tOrder.sAbbreviation, _
                                tOrder.bPriceBased, _
                                enuChevronTypes.enuOrder, _
                                nTextColor, _
                                nCtrlColor, _
                                True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)

                    ' A bracket entry gets a second "ST" tag at its stop level, parented to the
                    ' order tag in the slot before it.
                    If tOrder.nOrderType = IOrder.enuOrderType.enuBracketEntry Then
                        ReDim Preserve matTradingChevron(matTradingChevron.Length + 1 - 1)
                        SetTypeInfo(matTradingChevron.Length - 1, _
                                    tOrder.fStopLevel, _
                                    tOrder.nStepIndex, _
                                    tOrder.nConditionIndex, _
                                    tOrder.nOrderIndex, _
                                    "ST", _
                                    tOrder.bPriceBased, _
                                    enuChevronTypes.enuOrder, _
                                    nTextColor, _
                                    nCtrlColor, _
                                    True, True, matTradingChevron.Length - 1 - 1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                    End If

                Next
                If tStateInfo.bCompleted And Not tStateInfo.bPosition Then
                    ' nChevronType is still at its default of 0 (enuInitial) in this branch, so
                    ' slot 0 keeps its own current price and becomes the "T" tag in the initial
                    ' colour.
                    SetTypeInfo(0, matTradingChevron(nChevronType).fCurrentPrice, 0, 0, 0, "T", True, enuChevronTypes.enuInitial, nInitialColor, nNullifyingCtrlColor, True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                End If

            Else
                ' Summary label: "L-" or "S-" when in position, followed by the plan's short
                ' period description with its spaces removed.
                If tStateInfo.bInPosition Then
                    If tStateInfo.bLong Then
                        sDescription = "L-"
                    Else
                        sDescription = "S-"
                    End If
                End If

                sDescription = sDescription & Replace(period.XShortDescriptionTL, " ", "", 1, -1, CompareMethod.Text)

                ' With an underlyer level, the tag sits at that level and is coloured by state.
                ' Without one, it sits at the last close and shows only the period.
                If tStateInfo.fUnderlyerLevel > 0 Then
                    If tStateInfo.bCompleted Then
                        nTextColor = mnColorBackground Or &HFF000000
                        nCtrlColor = nNullifyingCtrlColor
                    ElseIf tStateInfo.bActive And tStateInfo.bInPosition Then
                        If tStateInfo.bLong Then
                            nTextColor = nProfitTypeTextColor
                        Else
                            nTextColor = nLossTypeTextColor
                        End If
                        nCtrlColor = nWhite
                    Else
                        nTextColor = nWhite
                        nCtrlColor = nNullifyingCtrlColor
                    End If
                    SetTypeInfo(matTradingChevron.Length - 1, tStateInfo.fUnderlyerLevel, 0, 0, 0, sDescription, True, enuChevronTypes.enuPosition, nTextColor, nCtrlColor, True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                Else
                    SetTypeInfo(matTradingChevron.Length - 1, dLastClose, 0, 0, 0, period.XShortDescriptionTL, True, enuChevronTypes.enuPosition, nOrderColor, nWhite, True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                End If

                If tStateInfo.bCompleted Then
                    SetTypeInfo(0, matTradingChevron(nChevronType).fCurrentPrice, 0, 0, 0, " T", True, enuChevronTypes.enuInitial, nInitialColor, nNullifyingCtrlColor, True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)
                End If
            End If
        Else
            'if no underlying price then there is no trade plan yet.
            sDescription = "T"
            ' No plan. When slot 0 was dragged into the chart (not bInitial), the "T" tag moves to
            ' slot 1 at the dragged order level, slot 0 is switched off, and slot 1 is marked
            ' clicked so the drag continues on it. Otherwise slot 0 stays the "T" tag and the
            ' order level is cleared.
            If Not bInitial Then
                nTextColor = nOrderColor
                nCtrlColor = nWhite
                nChevronType = enuChevronTypes.enuChevron
                fVolma = mtState.fOrderLevel
                'turn off the checking of other buttons.
                matTradingChevron(nChevronType - 1).bClicked = False
                matTradingChevron(nChevronType - 1).bAvailable = False
                matTradingChevron(nChevronType).bClicked = True
            Else
                nTextColor = nInitialColor
                nCtrlColor = &HFF000000
                nChevronType = enuChevronTypes.enuInitial
                mtState.fOrderLevel = 0
                fVolma = matTradingChevron(nChevronType).fCurrentPrice
            End If

            SetTypeInfo(nChevronType, fVolma, 0, 0, 0, sDescription, True, nChevronType, nTextColor, nCtrlColor, True, False, -1, False, -1, False, False, tStateInfo.nPeriodicity, tStateInfo.nCompression, tStateInfo.sTPExchange)

        End If

    End Sub

    ''' <summary>
    ''' Appends one tag per fulcrum level: two for a fulcrum trading both ways (upper and lower
    ''' level), and one for a long (upper) or short (lower) fulcrum. Each tag is stored as
    ''' enuChevron with bFulcrum, its id and the fulcrum's own periodicity and compression. It is
    ''' labelled "F", or "F-" plus the period when that period differs from the chart's.
    ''' </summary>
    Private Sub InitializeFulcrumChevrons(ByVal tStateInfo As ITradePlan.TypeTradePlanState)
        Dim i, nTradeTypeColor, nTradeTypeTextColor, nNullifyingTextColor, nNullifyingCtrlColor, nEditColor, nWhite As Integer
        Dim nUpperFillColor, nUpperTextColor, nLowerFillColor, nLowerTextColor As Integer
        Dim period As VTUtility70.CPeriod
        Dim desc As String
        period = New VTUtility70.CPeriod
        If tStateInfo.nNumFulcrums <= 0 Then Exit Sub
        nNullifyingTextColor = &HFFFF Or &HFF000000
        nEditColor = &HFF6600 Or &HFF000000
        If (mnColorBackground And 255) > 128 Then
            nTradeTypeTextColor = 208
        Else
            nTradeTypeTextColor = 255
        End If
        nTradeTypeTextColor = nTradeTypeTextColor Or &HFF000000
        If (mnColorBackground Or 0) > 0 Then
            nNullifyingCtrlColor = 0 'black
        Else
            nNullifyingCtrlColor = &HFFFFFF 'white
        End If
        nNullifyingCtrlColor = nNullifyingCtrlColor Or &HFF000000
        If (mnColorBackground And &HFF00) > 32768 Then
            nTradeTypeColor = 49152 'green
        Else
            nTradeTypeColor = 65280
        End If
        nTradeTypeColor = nTradeTypeColor Or &HFF000000

        nWhite = -1
        For i = 0 To tStateInfo.nNumFulcrums - 1

            ' The slot is added before the trade condition is examined. A condition matching no
            ' case leaves the slot at its defaults, unavailable and not price-based, so it is
            ' neither drawn nor hit.
            ReDim Preserve matTradingChevron(matTradingChevron.Length + 1 - 1)

            Dim tFulcrum As ITradePlan.TypeTradePlanStateFulcrum = tStateInfo.atFulcrums(i)

            period.Periodicity = tFulcrum.nPeriodicity
            period.Compression = tFulcrum.nCompression
            If CType(moDP, CNSDPBase).Periodicity = tFulcrum.nPeriodicity AndAlso CType(moDP, CNSDPBase).Compression = tFulcrum.nCompression Then
                desc = "F"
            Else
                desc = "F-" & period.XShortDescriptionTL
            End If
            ' An armed fulcrum colours the side or sides it is armed for, and one being edited
            ' uses the edit colour on both sides. Otherwise both sides are white with the
            ' nullifying text colour.
            If tFulcrum.bArmed Then
                If tFulcrum.nArmedCondition = IFulcrum.enuFulcrumTradeCondition.enuBoth Then
                    nUpperFillColor = nTradeTypeColor
                    nUpperTextColor = nWhite
                    nLowerFillColor = nTradeTypeTextColor
                    nLowerTextColor = nWhite
                ElseIf tFulcrum.nArmedCondition = IFulcrum.enuFulcrumTradeCondition.enuLong Then
                    nUpperFillColor = nTradeTypeColor
                    nUpperTextColor = nWhite
                    nLowerFillColor = nWhite
                    nLowerTextColor = nNullifyingCtrlColor
                Else
                    nLowerFillColor = nTradeTypeTextColor
                    nLowerTextColor = nWhite
                    nUpperFillColor = nWhite
                    nUpperTextColor = nNullifyingCtrlColor
                End If
            ElseIf tFulcrum.bEditing Then
                nUpperFillColor = nEditColor
                nUpperTextColor = nWhite
                nLowerFillColor = nEditColor
                nLowerTextColor = nWhite
            Else
                nUpperFillColor = nWhite
                nUpperTextColor = nNullifyingCtrlColor
                nLowerFillColor = nWhite
                nLowerTextColor = nNullifyingCtrlColor
            End If
            Select Case tFulcrum.nTradeCondition
                Case IFulcrum.enuFulcrumTradeCondition.enuBoth
                    SetTypeInfo(matTradingChevron.Length - 1, tFulcrum.fUpperTradingLevel, 0, 0, 0, desc, True, _
                                enuChevronTypes.enuChevron, nUpperFillColor, nUpperTextColor, True, False, -1, True, tFulcrum.nID, False, False, tFulcrum.nPeriodicity, tFulcrum.nCompression, tStateInfo.sTPExchange)
                    ReDim Preserve matTradingChevron(matTradingChevron.Length + 1 - 1)
                    SetTypeInfo(matTradingChevron.Length - 1, tFulcrum.fLowerTradingLevel, 0, 0, 0, desc, True, _
                                enuChevronTypes.enuChevron, nLowerFillColor, nLowerTextColor, True, False, -1, True, tFulcrum.nID, False, False, tFulcrum.nPeriodicity, tFulcrum.nCompression, tStateInfo.sTPExchange)
                Case IFulcrum.enuFulcrumTradeCondition.enuLong
                    SetTypeInfo(matTradingChevron.Length - 1, tFulcrum.fUpperTradingLevel, 0, 0, 0, desc, True, _
                                enuChevronTypes.enuChevron, nUpperFillColor, nUpperTextColor, True, False, -1, True, tFulcrum.nID, False, False, tFulcrum.nPeriodicity, tFulcrum.nCompression, tStateInfo.sTPExchange)
                Case IFulcrum.enuFulcrumTradeCondition.enuShort
                    SetTypeInfo(matTradingChevron.Length - 1, tFulcrum.fLowerTradingLevel, 0, 0, 0, desc, True, _
                                enuChevronTypes.enuChevron, nLowerFillColor, nLowerTextColor, True, False, -1, True, tFulcrum.nID, False, False, tFulcrum.nPeriodicity, tFulcrum.nCompression, tStateInfo.sTPExchange)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Counts the virtuals and orders that are not based on price, adding them to the running total
    ''' without clearing it first.
    ''' </summary>
    Private Sub CalcNonPriceConditions(ByRef tStateInfo As ITradePlan.TypeTradePlanState)
        Dim i As Integer
        For i = 0 To tStateInfo.nNumVirtuals - 1
            If Not tStateInfo.atVirtuals(i).bPriceBased Then mnNonPriceConditions = mnNonPriceConditions + 1
        Next
        For i = 0 To tStateInfo.nNumOrders - 1
            If Not tStateInfo.atOrders(i).bPriceBased Then mnNonPriceConditions = mnNonPriceConditions + 1
        Next
    End Sub

    ''' <summary>
    ''' Final layout and paint. MergeOverlapList first carries overlap lists across neighbouring
    ''' slots. Each available price tag then gets its final Y and X shift and a rebuilt outline.
    ''' Tags are painted from the highest slot down, and non-price tags are collected for
    ''' DrawNonPriceStops.
    ''' </summary>
    Private Sub DrawChevronsIntoBuffers(ByRef tStateInfo As ITradePlan.TypeTradePlanState)
        Dim bArrowDown, bArrowUp As Boolean
        Dim bTopClip, bBottomClip As Boolean
        Dim fCurrentPriceX As Single
        Dim fTitleY, fVolumeY As Single
        Dim i, nOriX As Integer
        Dim anPos2() As Integer
        ' Tags start 3 pixels right of the data-plus-title scale's origin.
        fCurrentPriceX = moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma).tDevScale.fOriginX + 3 * mfOnePixelSizeX

        fTitleY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
        fVolumeY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight

        MergeOverlapList()

        For i = 0 To matTradingChevron.Length - 1
            If matTradingChevron(i).bAvailable And matTradingChevron(i).bPriceBased Then

                ' Slot 0 keeps the Y that SetTradingChevron gave it and gets no X shift. Every
                ' other tag starts from the Y of the lowest-index tag it overlaps, so a stack
                ' shares one Y. The reserve on the clipped side then grows to 3 pixels per repeat,
                ' and the second ClipTradingChevron applies the grown reserve.
                If i <> 0 Then
                    'returns the highest overlap for that guy to base the initial y placement off of.
                    matTradingChevron(i).fPriceDev2 = ClipTradingChevron(matTradingChevron(HighestOrLowestOverlap(i, True)).fPriceDev2, fVolumeY, fTitleY, bTopClip, bBottomClip)
                    If bTopClip Then
                        If mnMaxHeightTop > 3 * matTradingChevron(i).nRepeat * mfOnePixelSizeY Then
                            'do nothing
                        Else
                            mnMaxHeightTop = 3 * matTradingChevron(i).nRepeat * mfOnePixelSizeY
                        End If
                    ElseIf bBottomClip Then
                        If mnMaxHeightBottom > 3 * matTradingChevron(i).nRepeat * mfOnePixelSizeY Then
                            'do nothing
                        Else
                            mnMaxHeightBottom = 3 * matTradingChevron(i).nRepeat * mfOnePixelSizeY
                        End If
                    End If
                    matTradingChevron(i).fPriceDev2 = ClipTradingChevron(matTradingChevron(i).fPriceDev2, fVolumeY, fTitleY, bTopClip, bBottomClip)

                    ' Example: with mnWidth 30 and nRepeat 2, the tag is drawn 60 units right of
                    ' the first tag. nOriX is still 0 for slot 0 because slot 0 is processed
                    ' first.
                    nOriX = mnWidth * matTradingChevron(i).nRepeat
                End If
                SetPolygon(fCurrentPriceX + nOriX, matTradingChevron(i).fPriceDev2, i, 0)
            End If
        Next
        ' Painting runs from the highest slot down. A threshold's parent has a lower slot, so it
        ' is painted after the threshold, and the parent's nRepeat, which DrawTradingChevron
        ' reads, has not yet been reset. The first clipped tag painted claims the edge arrow.
        For i = matTradingChevron.Length - 1 To 0 Step -1
            If matTradingChevron(i).bPriceBased Then
                DrawTradingChevron(i, tStateInfo, bArrowUp, bArrowDown)
                matTradingChevron(i).nRepeat = 0
                ' The price label is drawn only for the hovered tag, and never for slot 0 or a
                ' clipped tag.
                If mtState.nMouseOver = i And Not i = 0 And Not matTradingChevron(i).bClipped Then DrawPrice(i)

            ElseIf Not matTradingChevron(i).nType = enuChevronTypes.enuInitial Then
                ' Collected in descending slot order; DrawNonPriceStops walks the list backwards,
                ' so the boxes appear in ascending slot order.
                If anPos2 Is Nothing Then ReDim anPos2(0) Else ReDim Preserve anPos2(anPos2.Length - 1 + 1)
                anPos2(anPos2.Length - 1) = i
            End If
        Next

        ' Counted non-price conditions may all be initial tags, which leave anPos2 empty.
        If mnNonPriceConditions > 0 Then
            DrawNonPriceStops(If(anPos2, New Integer() {}))
        End If

    End Sub

    ''' <summary>
    ''' Writes one slot from scratch: its fields, click state, device Y, clip flag and, for price
    ''' tags, the outline. SetTradingChevron then checks for overlaps and stores the label and
    ''' colours. The slot's overlap list is reset to the single free slot.
    ''' </summary>
    Private Sub SetTypeInfo(ByVal nCount As Integer, ByVal fPrice As Single, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal sText As String, ByVal bPriceBased As Boolean, ByVal nType As enuChevronTypes, ByVal nFillColor As Integer, ByVal nTextColor As Integer, ByVal bAvailable As Boolean, ByVal bThreshold As Boolean, ByVal nParent As Integer, ByVal bFulcrum As Boolean, ByVal nFulcrumID As Integer, ByVal bCloseButton As Boolean, bHideFlag As Boolean, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)
        ReDim matTradingChevron(nCount).anOverlapPairs(0)
        Dim fTitleY, fVolumeY, fPriceDev As Single
        Dim fOriX, fCurrentPriceX As Single
        Dim bClippedTop, bClippedBottom As Boolean
        fCurrentPriceX = moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma).tDevScale.fOriginX + 3 * mfOnePixelSizeX
        fTitleY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
        fVolumeY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
        CScaling.ConvertCoordinates(moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma), True, 0, fPrice, fOriX, fPriceDev)
        ' Only the clip flags are used here. The clamped value is discarded, so fPriceDev keeps
        ' the unclipped Y.
        ClipTradingChevron(fPriceDev, fVolumeY, fTitleY, bClippedTop, bClippedBottom)
        matTradingChevron(nCount).bAvailable = bAvailable
        matTradingChevron(nCount).bClipped = (bClippedTop Or bClippedBottom)
        matTradingChevron(nCount).fCurrentPrice = fPrice
        matTradingChevron(nCount).bPriceBased = bPriceBased
        matTradingChevron(nCount).bHideFlag = bHideFlag
        matTradingChevron(nCount).bThreshold = bThreshold
        matTradingChevron(nCount).nType = nType
        matTradingChevron(nCount).nStep = nStep
        matTradingChevron(nCount).nCondition = nCondition
        matTradingChevron(nCount).nOrder = nOrder
        If matTradingChevron(nCount).bThreshold Then
            matTradingChevron(nCount).nParent = nParent
        Else
            matTradingChevron(nCount).nParent = -1
        End If
        ' Only virtual and order slots regain their click flag from mtState.nClicked; other kinds
        ' keep whatever flag they had. Slot 0 also keeps its old fPriceDev2, because
        ' SetTradingChevron pins it to the edge.
        If nCount = mtState.nClicked And (nType = enuChevronTypes.enuVirtual Or nType = enuChevronTypes.enuOrder) Then matTradingChevron(nCount).bClicked = True
        'else do not change clicking status.
        If nCount <> 0 Then matTradingChevron(nCount).fPriceDev2 = fPriceDev
        matTradingChevron(nCount).bFulcrum = bFulcrum
        matTradingChevron(nCount).nFulcrumID = nFulcrumID
        matTradingChevron(nCount).bCloseButton = bCloseButton
        matTradingChevron(nCount).nPeriodicity = nPeriodicity
        matTradingChevron(nCount).nCompression = nCompression
        matTradingChevron(nCount).sTPExchange = sTPExchange
        If bPriceBased Then SetPolygon(fCurrentPriceX, fPriceDev, nCount, 0)

        SetTradingChevron(nCount, fPrice, sText, nFillColor, nTextColor)

    End Sub
    ''' <summary>
    ''' Builds the 5-point outline in device units, truncated toward zero. Point 0 is the tip at the
    ''' price, points 1 and 4 are the shoulders 4 pixels right and half the padded text height on
    ''' either side, and points 2 and 3 are the far corners. A close button has no tip, so its left
    ''' side is straight and it is 5 pixels narrower. Every call here passes nCount 0, so the terms
    ''' in nCount add nothing.
    ''' </summary>
    Private Sub SetPolygon(ByVal fX As Single, ByVal fPriceDev As Single, ByVal nType As Integer, ByVal nCount As Integer)
        'moved here so that these coords can be used to set where the line extends to.
        Dim afX0(CHEVRON_POINTS) As Single
        Dim afY0(CHEVRON_POINTS) As Single
        Dim nHeight As Integer
        Dim nPosWidth As Integer
        Dim sPos As String

        ' Position and fulcrum labels longer than "L-D" (3 characters) select "A". Only position
        ' tags use that choice to grow wider, by one "A" width.
        If matTradingChevron(nType).nType = enuChevronTypes.enuPosition Or matTradingChevron(nType).bFulcrum Then
            If Len(matTradingChevron(nType).sLabel) > Len("L-D") Then
                sPos = "A"
            Else
                sPos = ""
            End If
        End If

        If matTradingChevron(nType).nType = enuChevronTypes.enuPosition Then
            nPosWidth = TextWidth(sPos)
        Else
            nPosWidth = 0
        End If


        ' Also refreshes mnWidth and mnHeight as a side effect. Example: a text height of 8 at one
        ' unit per pixel gives nHeight 10, so the shoulders sit 5 units either side of the tip.
        mnWidth = TextWidth("ABC") + 4 * mfOnePixelSizeX
        nHeight = TextHeight("AB") + 2 * mfOnePixelSizeY
        mnHeight = nHeight
        ReDim matTradingChevron(nType).afX(4)
        ReDim matTradingChevron(nType).afY(4)

        If matTradingChevron(nType).bCloseButton Then
            matTradingChevron(nType).afX(0) = Fix(fX)
            matTradingChevron(nType).afX(1) = Fix(fX)
            matTradingChevron(nType).afX(2) = Fix(fX + mnWidth - 5 * mfOnePixelSizeX)
            matTradingChevron(nType).afX(3) = Fix(fX + mnWidth - 5 * mfOnePixelSizeX)
            matTradingChevron(nType).afX(4) = Fix(fX)
        Else
            matTradingChevron(nType).afX(0) = Fix(fX)
            matTradingChevron(nType).afX(1) = Fix(fX + 4 * mfOnePixelSizeX)
            matTradingChevron(nType).afX(2) = Fix(fX + mnWidth + nPosWidth + 3 * mfOnePixelSizeX * nCount)
            matTradingChevron(nType).afX(3) = Fix(fX + mnWidth + nPosWidth + 3 * mfOnePixelSizeX * nCount)
            matTradingChevron(nType).afX(4) = Fix(fX + 4 * mfOnePixelSizeX)
        End If
        matTradingChevron(nType).afY(0) = Fix(fPriceDev)
        matTradingChevron(nType).afY(1) = Fix(CSng(fPriceDev + nHeight / 2 + 3 * mfOnePixelSizeY * nCount))
        matTradingChevron(nType).afY(2) = Fix(CSng(fPriceDev + nHeight / 2 + 3 * mfOnePixelSizeY * nCount))
        matTradingChevron(nType).afY(3) = Fix(CSng(fPriceDev - nHeight / 2 - 3 * mfOnePixelSizeY * nCount))
        matTradingChevron(nType).afY(4) = Fix(CSng(fPriceDev - nHeight / 2 - 3 * mfOnePixelSizeY * nCount))

    End Sub

    ''' <summary>
    ''' Sets a slot's drawn Y and stores its label and colours. Slot 0 is pinned half a text height
    ''' inside the fOriginY + fHeight edge. Other price tags are clipped, checked against the rest
    ''' for overlap, and clipped again if any overlap was found, because CheckOverlappingPrices may
    ''' have grown the reserves.
    ''' </summary>
    Private Sub SetTradingChevron(ByVal nType As Integer, ByVal fCurrentPrice As Single, ByVal sCurrentText As String, ByVal nCtrlColor As Integer, ByVal nTextColor As Integer)
        Dim i As Integer = 0
        Dim fOriX As Single
        Dim fOriY As Single
        Dim fTopY As Single
        Dim fBottomY As Single
        Dim fCurrentPriceX As Single
        Dim fPriceDev As Single
        Dim fPriceDev2 As Single
        Dim bClippedTop, bClippedBottom As Boolean

        fCurrentPriceX = moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma).tDevScale.fOriginX + 3 * mfOnePixelSizeX

        fOriY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
        fTopY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
        ' Unpadded height, unlike in SetPolygon; ClipTradingChevron uses this value from here on.
        mnHeight = TextHeight("AB")

        If matTradingChevron(nType).bPriceBased Then
            If nType = 0 Then
                fBottomY = fTopY
                fPriceDev2 = fBottomY - mnHeight / 2
                matTradingChevron(nType).fPriceDev2 = fPriceDev2
            Else
                CScaling.ConvertCoordinates(moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma), True, 0, fCurrentPrice, fOriX, fPriceDev)
                fBottomY = ClipTradingChevron(fPriceDev, fTopY, fOriY, bClippedTop, bClippedBottom)

                fPriceDev2 = fBottomY

                ' Returns this slot's repeat count, and 0 while another slot above 0 is clicked.
                i = CheckOverlappingPrices(nType, fPriceDev2)

                If i > 0 Then
                    fPriceDev2 = ClipTradingChevron(fPriceDev2, fTopY, fOriY, bClippedTop, bClippedBottom)
                End If
                matTradingChevron(nType).fPriceDev2 = fPriceDev2
            End If

        End If

        matTradingChevron(nType).sLabel = sCurrentText
        matTradingChevron(nType).nFillColor = nCtrlColor
        matTradingChevron(nType).nTextColor = nTextColor

    End Sub

    'mergeoverlaplist essentially checks if there is already an overlapping pair, and if so,
    ' moves the newer overlap entry into the other array. It also means that the later 
    'array won't set overlaps with the other prices already covered.

    Private Sub MergeOverlapList()
        Dim bRemoving As Boolean
        Dim anPosClipped As Integer
        Dim fPriceDev2 As Single
        Dim fTitleY, fVolumeY As Single
        Dim bTopClip, bBottomClip As Boolean
        Dim j As Integer

        fTitleY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
        fVolumeY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
        ' Walks neighbouring slots i and i+1 for i from 1 to Length-2. When i+1 already overlaps
        ' i, each partner of i that i+1 does not yet list is copied into i+1's list. When i+1 does
        ' not overlap i, i itself is added to i+1's list as soon as i+1 is found to overlap one of
        ' i's partners. Each addition bumps nRepeat and, if i+1 is clipped, raises the matching
        ' reserve.
        For i As Integer = 1 To matTradingChevron.Length - 2
            bRemoving = False
            j = 0

            If matTradingChevron(i).nRepeat > 0 And IsPaired(i + 1, i) Then
                Do While j <= matTradingChevron(i).anOverlapPairs.Length - 2
                    ' IsPaired finds a pair only when its first argument is the higher slot, so
                    ' the arguments are ordered by index here.
                    If i + 1 > matTradingChevron(i).anOverlapPairs(j) Then
                        bRemoving = IsPaired(i + 1, matTradingChevron(i).anOverlapPairs(j))
                    Else
                        bRemoving = IsPaired(matTradingChevron(i).anOverlapPairs(j), i + 1)
                    End If

                    If Not bRemoving Then
                        'essentially extends the pairs to the next guy's pair.
                        matTradingChevron(i + 1).anOverlapPairs(matTradingChevron(i + 1).anOverlapPairs.Length - 1) = matTradingChevron(i).anOverlapPairs(j)
                        ReDim Preserve matTradingChevron(i + 1).anOverlapPairs(matTradingChevron(i + 1).anOverlapPairs.Length + 1 - 1)
                        matTradingChevron(i + 1).nRepeat = matTradingChevron(i + 1).nRepeat + 1
                        fPriceDev2 = ClipTradingChevron(matTradingChevron(i + 1).fPriceDev2, fVolumeY, fTitleY, bTopClip, bBottomClip)
                        If bTopClip Then
                            anPosClipped = 1
                        ElseIf bBottomClip Then
                            anPosClipped = 2
                        Else
                            anPosClipped = 0

                        End If
                        'updates the values for the other guy of this pair.

                        If anPosClipped = 1 Then
                            If mnMaxHeightTop > 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY Then
                                'do nothing
                            Else
                                mnMaxHeightTop = 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY
                            End If
                        End If
                        If anPosClipped = 2 Then
                            If mnMaxHeightBottom > 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY Then
                                'do nothing
                            Else
                                mnMaxHeightBottom = 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY
                            End If
                        End If
                    End If
                    j = j + 1
                Loop
                'this state is if the overlaps are of different types.
            ElseIf matTradingChevron(i).nRepeat > 0 And Not IsPaired(i + 1, i) Then
                Do While j <= matTradingChevron(i).anOverlapPairs.Length - 2 And Not bRemoving
                    If i + 1 > matTradingChevron(i).anOverlapPairs(j) Then
                        bRemoving = IsPaired(i + 1, matTradingChevron(i).anOverlapPairs(j))
                    Else
                        bRemoving = IsPaired(matTradingChevron(i).anOverlapPairs(j), i + 1)
                    End If

                    If bRemoving Then
                        'essentially extends the pairs to the next guy's pair.
                        matTradingChevron(i + 1).anOverlapPairs(matTradingChevron(i + 1).anOverlapPairs.Length - 1) = i
                        ReDim Preserve matTradingChevron(i + 1).anOverlapPairs(matTradingChevron(i + 1).anOverlapPairs.Length + 1 - 1)
                        matTradingChevron(i + 1).nRepeat = matTradingChevron(i + 1).nRepeat + 1
                        fPriceDev2 = ClipTradingChevron(matTradingChevron(i + 1).fPriceDev2, fVolumeY, fTitleY, bTopClip, bBottomClip)
                        If bTopClip Then
                            anPosClipped = 1
                        ElseIf bBottomClip Then
                            anPosClipped = 2
                        Else
                            anPosClipped = 0

                        End If
                        'updates the values for the other guy of this pair.
                        If anPosClipped = 1 Then
                            If mnMaxHeightTop > 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY Then
                                'do nothing
                            Else
                                mnMaxHeightTop = 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY
                            End If
                        End If
                        If anPosClipped = 2 Then
                            If mnMaxHeightBottom > 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY Then
                                'do nothing
                            Else
                                mnMaxHeightBottom = 3 * matTradingChevron(i + 1).nRepeat * mfOnePixelSizeY
                            End If
                        End If
                    End If
                    j = j + 1
                Loop
            End If
        Next

    End Sub


    ''' <summary>
    ''' Draws each non-price tag as a small labelled box starting one pixel past the data area's
    ''' fOriginY edge, two boxes per row, and stores each box as a 2-point rectangle for
    ''' WithinNonPriceStop. Each box has its own buffer, created once and cleared on every paint.
    ''' </summary>
    Private Sub DrawNonPriceStops(ByRef anNonPrice() As Integer)
        If moPicture Is Nothing Then Exit Sub
        Dim i As Integer = 0
        Dim fYPos, fXPos, fOriY, fCurrentPriceX As Single
        Dim j, nCtrlColor As Integer
        fCurrentPriceX = moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma).tDevScale.fOriginX + 4 * mfOnePixelSizeX
        fOriY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
        fXPos = fCurrentPriceX
        fYPos = fOriY - 1 * mfOnePixelSizeY
        If (mnColorBackground Or 0) > 0 Then
            nCtrlColor = 0 'black 
        Else
            nCtrlColor = &HFFFFAA
        End If

        For j = anNonPrice.Length - 1 To 0 Step -1
            ' Two Line calls cover the same rectangle with different first arguments, the first in
            ' the background colour and the second in the control colour.
            moPicture.Line(38, fXPos, fYPos - TextHeight("AB"), fXPos + TextWidth("AB") + 4 * mfOnePixelSizeX, fYPos, mnColorBackground)
            moPicture.Line(22, fXPos, fYPos - TextHeight("AB"), fXPos + TextWidth("AB") + 4 * mfOnePixelSizeX, fYPos, nCtrlColor)
            ReDim matTradingChevron(anNonPrice(j)).afX(1)
            ReDim matTradingChevron(anNonPrice(j)).afY(1)
            matTradingChevron(anNonPrice(j)).afX(0) = fXPos
            matTradingChevron(anNonPrice(j)).afX(1) = fXPos + TextWidth("AB") + 4 * mfOnePixelSizeX
            matTradingChevron(anNonPrice(j)).afY(0) = fYPos - TextHeight("AB")
            matTradingChevron(anNonPrice(j)).afY(1) = fYPos
            If matTradingChevron(anNonPrice(j)).nBuffer = 0 Then
                matTradingChevron(anNonPrice(j)).nBuffer = moPicture.CreateBuffer(Nothing, enuZOrder.enuZOrderMiddle, "TradingChevron: " & matTradingChevron(anNonPrice(j)).sLabel)
            End If
            moPicture.ClearBuffer(matTradingChevron(anNonPrice(j)).nBuffer)
            moPicture.EnableBuffer(matTradingChevron(anNonPrice(j)).nBuffer, True, 0)
            moPicture.Text(matTradingChevron(anNonPrice(j)).sLabel, fXPos + 2 * 4 * mfOnePixelSizeX, fYPos - TextHeight("AB") + 3 * 2 * mfOnePixelSizeY, TextWidth("AB"), TextHeight("AB"), nCtrlColor, moFont, 5)

            i = i + 1
            ' After every second box, X returns to the start and Y moves one text height plus 2
            ' pixels further out; otherwise the next box goes one "AB" width plus 6 pixels to the
            ' right.
            If i Mod 2 = 0 Then
                fXPos = fCurrentPriceX
                fYPos = fYPos - TextHeight("AB") - 2 * mfOnePixelSizeY
            Else
                fXPos = fXPos + TextWidth("AB") + 3 * 2 * mfOnePixelSizeX
                fYPos = fYPos

            End If

        Next
        ' The only reset of the count that CalcNonPriceConditions builds up.
        mnNonPriceConditions = 0
    End Sub

    ''' <summary>
    ''' Paints one tag into its own buffer: an edge arrow and early exit when clipped, then the
    ''' outline, an inset shadow for chevron and initial tags, the threshold bracket, the type flag,
    ''' the label, and the line from the step marker. bArrowUp and bArrowDown are shared across
    ''' calls, so each edge gets at most one arrow.
    ''' </summary>
    Private Sub DrawTradingChevron(ByVal nChevron As Integer, ByRef tStateInfo As ITradePlan.TypeTradePlanState, ByRef bArrowUp As Boolean, ByRef bArrowDown As Boolean)
        'vOverlap is a counting value for overlapping prices.  Needed for setting the relative chevron when repeating the chevron.
        Dim vOverlap As Integer
        Dim sLen As Integer
        If moPicture Is Nothing Then Exit Sub
        If Not matTradingChevron(nChevron).bAvailable Then Exit Sub
        Dim afX2(CHEVRON_POINTS - 1) As Single
        Dim afY2(CHEVRON_POINTS - 1) As Single

        Dim i, nArrowDirectionColor, nCtrlColor, nTextColor As Integer
        Dim nThresholdLeft, nThresholdTop As Integer
        Dim rFlag As TypeRect
        Dim fTitleY, fVolumeY As Single

        If (mnColorBackground Or 0) > 0 Then
            nCtrlColor = &HFF000000 'black 
        Else
            nCtrlColor = &HFFFFFFFF
        End If
        If (mnColorBackground And 255) > 128 Then
            nArrowDirectionColor = 208 Or &HFF000000
        Else
            nArrowDirectionColor = 255 Or &HFF000000
        End If
        nTextColor = &HFFFF Or &HFF000000


        fTitleY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
        fVolumeY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
        Dim fCurrentPriceX As Single = moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma).tDevScale.fOriginX
        ' The buffer is created once per slot and cleared on every paint; DestroyBuffers releases
        ' it.
        If matTradingChevron(nChevron).nBuffer = 0 Then
            matTradingChevron(nChevron).nBuffer = moPicture.CreateBuffer(Nothing, enuZOrder.enuZOrderMiddle, "TradingChevron: " & matTradingChevron(nChevron).sLabel)
        End If
        moPicture.ClearBuffer(matTradingChevron(nChevron).nBuffer)
        moPicture.EnableBuffer(matTradingChevron(nChevron).nBuffer, True, 0)
        If Not matTradingChevron(nChevron).nType = enuChevronTypes.enuInitial AndAlso StrComp(matTradingChevron(nChevron).sLabel, "T", vbTextCompare) <> 0 Then
            Dim bTop, bBottom As Boolean

            ' The flags come back in the order bBottom, bTop, so bBottom holds
            ' ClipTradingChevron's bClippedTop result. The arrow at fVolumeY is drawn for bBottom
            ' and the one at fTitleY for bTop, and a tag outside the band is not painted itself.
            ' Initial tags and "T" tags skip this step.
            ClipTradingChevron(matTradingChevron(nChevron).afY(0), fVolumeY, fTitleY, bBottom, bTop)
            If bBottom And Not bArrowUp Then
                moPicture.Line(0, fCurrentPriceX, fVolumeY, fCurrentPriceX, fVolumeY + 15 * mfOnePixelSizeY, nArrowDirectionColor)
                moPicture.Triangle(fCurrentPriceX, fVolumeY, fCurrentPriceX + 4 * mfOnePixelSizeX, fVolumeY + 4 * mfOnePixelSizeY, fCurrentPriceX - 4 * mfOnePixelSizeX, fVolumeY + 4 * mfOnePixelSizeY, nArrowDirectionColor, nArrowDirectionColor)
                bArrowUp = True
            ElseIf bTop And Not bArrowDown Then
                moPicture.Line(0, fCurrentPriceX, fTitleY, fCurrentPriceX, fTitleY - 15 * mfOnePixelSizeY, nArrowDirectionColor)
                moPicture.Triangle(fCurrentPriceX, fTitleY, fCurrentPriceX + 4 * mfOnePixelSizeX, fTitleY - 4 * mfOnePixelSizeY, fCurrentPriceX - 4 * mfOnePixelSizeX, fTitleY - 4 * mfOnePixelSizeY, nArrowDirectionColor, nArrowDirectionColor)
                bArrowDown = True
            End If
            If bTop Or bBottom Then Exit Sub
        End If

        ' The outline colour is the background-based nCtrlColor; the fill is nFillColor, stored by
        ' SetTradingChevron from its nCtrlColor argument.
        moPicture.Polygon(matTradingChevron(nChevron).afX, matTradingChevron(nChevron).afY, 5, nCtrlColor, matTradingChevron(nChevron).nFillColor)
        If (matTradingChevron(nChevron).nType = enuChevronTypes.enuChevron Or matTradingChevron(nChevron).nType = enuChevronTypes.enuInitial) And Not matTradingChevron(nChevron).bCloseButton Then
            ' The inset copy sits one pixel in from the tip and the right edge, and one pixel in
            ' vertically at points 1 to 4.
            Call CreateShadow(nChevron, afX2, afY2)
            moPicture.Polygon(afX2, afY2, 5, nCtrlColor, matTradingChevron(nChevron).nFillColor)
        End If
        If (matTradingChevron(nChevron).nType = enuChevronTypes.enuChevron Or matTradingChevron(nChevron).nType = enuChevronTypes.enuInitial Or matTradingChevron(nChevron).nType = enuChevronTypes.enuOrder) And Not mnColorBackground = 0 Then
            moPicture.Line(0, afX2(0) + 1 * mfOnePixelSizeX, afY2(0), afX2(1) + 1 * mfOnePixelSizeY, afY2(1), 0)
            moPicture.Line(0, afX2(0) + 1 * mfOnePixelSizeX, afY2(0), afX2(4) + 1 * mfOnePixelSizeY, afY2(4), 0)
        End If

        ' vOverlap counts higher slots that list this tag as an overlap. The type flag is drawn
        ' only when there are none and this tag has no repeats of its own.
        For i = nChevron + 1 To matTradingChevron.Length - 1
            'looks for repeats, and if finds, draws repeated chevrons. 
            If IsPaired(i, nChevron) And matTradingChevron(i).bPriceBased Then
                vOverlap = vOverlap + 1
            Else
                vOverlap = vOverlap
            End If
        Next


        'overwrites the flag at the end point for readability.

        If matTradingChevron(nChevron).bFulcrum Then
            ' Fulcrum labels may start at the tip, while other labels start at the shoulder. The
            ' rectangle sits one pixel inside the tag vertically.
            rFlag.nLeft = matTradingChevron(nChevron).afX(0)
        Else
            rFlag.nLeft = matTradingChevron(nChevron).afX(1)
        End If
        rFlag.nRight = matTradingChevron(nChevron).afX(2)

        rFlag.nTop = matTradingChevron(nChevron).afY(4) + 1 * mfOnePixelSizeY
        rFlag.nBottom = matTradingChevron(nChevron).afY(2) - 1 * mfOnePixelSizeY
        ' A threshold tag gets a bracket linking it to its parent. sLen is the bracket's X. It
        ' lies right of whichever of the two has more repeats, with room for the parent's flag
        ' letter ("V") when the parent is not a chevron. With equal non-zero repeats, it sits 4
        ' pixels right of this tag.
        If matTradingChevron(nChevron).bThreshold Then
            'sets the location and type of the toolbar
            If matTradingChevron(nChevron).nRepeat = 0 And matTradingChevron(matTradingChevron(nChevron).nParent).nRepeat = 0 _
            Or matTradingChevron(matTradingChevron(nChevron).nParent).nRepeat > matTradingChevron(nChevron).nRepeat Then
                If matTradingChevron(matTradingChevron(nChevron).nParent).nType <> enuChevronTypes.enuChevron Then
                    sLen = matTradingChevron(matTradingChevron(nChevron).nParent).afX(2) + TextWidth("V") + 3 * mfOnePixelSizeX + 4 * mfOnePixelSizeX
                Else
                    sLen = matTradingChevron(matTradingChevron(nChevron).nParent).afX(2) + 4 * mfOnePixelSizeX
                End If
            ElseIf matTradingChevron(nChevron).nRepeat > matTradingChevron(matTradingChevron(nChevron).nParent).nRepeat Then
                If matTradingChevron(matTradingChevron(nChevron).nParent).nType <> enuChevronTypes.enuChevron Then
                    sLen = matTradingChevron(nChevron).afX(2) + TextWidth("V") + 3 * mfOnePixelSizeX + 4 * mfOnePixelSizeX
                Else
                    sLen = matTradingChevron(nChevron).afX(2) + 4 * mfOnePixelSizeX
                End If
            Else
                sLen = (rFlag.nRight + 4 * mfOnePixelSizeX)
            End If

            ' nThresholdLeft is where the horizontal leg at the parent's Y begins: past the
            ' parent's flag when the parent has no repeats and is not a chevron.
            If matTradingChevron(matTradingChevron(nChevron).nParent).nRepeat = 0 Then
                If matTradingChevron(matTradingChevron(nChevron).nParent).nType <> enuChevronTypes.enuChevron Then
                    nThresholdLeft = matTradingChevron(matTradingChevron(nChevron).nParent).afX(2) + TextWidth("V") + 4 * mfOnePixelSizeX
                Else
                    nThresholdLeft = matTradingChevron(matTradingChevron(nChevron).nParent).afX(2) + 1 * mfOnePixelSizeX
                End If
            Else
                nThresholdLeft = matTradingChevron(matTradingChevron(nChevron).nParent).afX(2) + 1 * mfOnePixelSizeX
            End If

            ' The vertical leg stops one pixel short of the parent's tip, on this tag's side.
            If matTradingChevron(nChevron).afY(0) > matTradingChevron(matTradingChevron(nChevron).nParent).afY(0) Then
                nThresholdTop = matTradingChevron(matTradingChevron(nChevron).nParent).afY(0) - 1 * mfOnePixelSizeY
            ElseIf matTradingChevron(nChevron).afY(0) < matTradingChevron(matTradingChevron(nChevron).nParent).afY(0) Then
                nThresholdTop = matTradingChevron(matTradingChevron(nChevron).nParent).afY(0) + 1 * mfOnePixelSizeY
            Else
                nThresholdTop = matTradingChevron(matTradingChevron(nChevron).nParent).afY(0)
            End If

            'Draw the toolbar
            moPicture.Line(0, rFlag.nRight, matTradingChevron(nChevron).afY(0), sLen, matTradingChevron(nChevron).afY(0), nArrowDirectionColor)
            moPicture.Line(0, sLen, matTradingChevron(nChevron).afY(0), sLen, nThresholdTop, nArrowDirectionColor)
            moPicture.Line(0, nThresholdLeft, matTradingChevron(matTradingChevron(nChevron).nParent).afY(0), sLen, matTradingChevron(matTradingChevron(nChevron).nParent).afY(0), nArrowDirectionColor)

        End If

        If vOverlap = 0 And matTradingChevron(nChevron).nRepeat = 0 And Not matTradingChevron(nChevron).bThreshold Then DrawFlag(nChevron, rFlag)

        'flag and chevron have the same nRepeat.

        If Len(matTradingChevron(nChevron).sLabel) = 1 Then
            sLen = 5 * mfOnePixelSizeX
        ElseIf Len(matTradingChevron(nChevron).sLabel) = 2 Then
            sLen = 2 * mfOnePixelSizeX
        Else
            sLen = 0
        End If

        ' One-character labels shift 5 pixels right and two-character labels 2 pixels, so short
        ' labels sit nearer the middle; the text is clipped to rFlag.
        moPicture.ClipText(matTradingChevron(nChevron).afX(1) + sLen, matTradingChevron(nChevron).afY(4) + 1 * mfOnePixelSizeY, ETO_CLIPPED, rFlag.nLeft, rFlag.nRight, rFlag.nTop, rFlag.nBottom, matTradingChevron(nChevron).sLabel, matTradingChevron(nChevron).nTextColor, CObj(moFont))
        ' The connecting line runs only when the plan has steps, the tag is neither a position nor
        ' an initial tag, and it has no repeats. Chevrons start from the first step record that is
        ' both the last order and drawn; other tags start from the last step if it was drawn.
        If tStateInfo.nNumSteps > 0 And Not matTradingChevron(nChevron).nType = enuChevronTypes.enuPosition And Not matTradingChevron(nChevron).nType = enuChevronTypes.enuInitial And matTradingChevron(nChevron).nRepeat = 0 Then
            If matTradingChevron(nChevron).nType = enuChevronTypes.enuChevron Then
                For i = 0 To matStepRecord.Length - 1
                    If matStepRecord(i).bLastOrder AndAlso matStepRecord(i).bDrawn Then
                        moPicture.Line(0, matStepRecord(i).fXPos, matTradingChevron(nChevron).fPriceDev2, matTradingChevron(nChevron).afX(0), matTradingChevron(nChevron).fPriceDev2, nCtrlColor)
                        Exit For
                    End If
                Next
            ElseIf matStepRecord(tStateInfo.nNumSteps - 1).bDrawn Then
                moPicture.Line(0, matStepRecord(tStateInfo.nNumSteps - 1).fXPos, matTradingChevron(nChevron).fPriceDev2, matTradingChevron(nChevron).afX(0), matTradingChevron(nChevron).fPriceDev2, nCtrlColor)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes the tag's price as text just past afY(3), over a box in one of two colours chosen by
    ''' whether the background's low 24 bits are all set. Prices longer than 5 characters move 4
    ''' pixels left.
    ''' </summary>
    Private Sub DrawPrice(ByVal nType As Integer)
        If moPicture Is Nothing Then Exit Sub
        If Not matTradingChevron(nType).bAvailable Then Exit Sub

        Dim fHeight, fDisplayWidth As Single
        Dim nCtrlColor As Integer
        Dim s As Integer
        Dim sSymbol As String

        nCtrlColor = &HFF000000
        ' The Single price is converted implicitly to a String.
        sSymbol = matTradingChevron(nType).fCurrentPrice
        If Len(sSymbol) > 5 Then
            s = 4 * mfOnePixelSizeX
        Else
            s = 0
        End If
        fDisplayWidth = moPicture.TextWidthEx(sSymbol, moTemplate.ChevronFont)
        fHeight = moPicture.TextHeightEx(sSymbol, moTemplate.ChevronFont)
        moPicture.EnableBuffer(matTradingChevron(nType).nBuffer, True, 0)
        moPicture.Line(38, matTradingChevron(nType).afX(1) - s, matTradingChevron(nType).afY(3) - fHeight * mfOnePixelSizeY, matTradingChevron(nType).afX(1) - s + fDisplayWidth, matTradingChevron(nType).afY(3), CType(IIf((mnColorBackground And 16777215) = &HFFFFFF, &HD0D0D0 Or &HFF000000, &HFFFFFF Or &HFF000000), Integer))
        moPicture.Text(sSymbol, matTradingChevron(nType).afX(1) - s, matTradingChevron(nType).afY(3) - fHeight * mfOnePixelSizeY, fDisplayWidth, fHeight, nCtrlColor, moTemplate.ChevronFont, enuTextFormat.enuTextFormatTop)

    End Sub

    Private Sub CreateShadow(ByVal nType As Integer, ByRef afX() As Single, ByRef afY() As Single)
        afX(0) = matTradingChevron(nType).afX(0) + 1 * mfOnePixelSizeX
        afX(1) = matTradingChevron(nType).afX(1)
        afX(2) = matTradingChevron(nType).afX(2) - 1 * mfOnePixelSizeX
        afX(3) = matTradingChevron(nType).afX(3) - 1 * mfOnePixelSizeX
        afX(4) = matTradingChevron(nType).afX(4)
        afY(0) = matTradingChevron(nType).afY(0)
        afY(1) = matTradingChevron(nType).afY(1) - 1 * mfOnePixelSizeY
        afY(2) = matTradingChevron(nType).afY(2) - 1 * mfOnePixelSizeY
        afY(3) = matTradingChevron(nType).afY(3) + 1 * mfOnePixelSizeY
        afY(4) = matTradingChevron(nType).afY(4) + 1 * mfOnePixelSizeY
    End Sub

    ''' <summary>
    ''' Draws the one-letter type flag, "V" for a virtual and "O" for an order, just right of the
    ''' tag. Other kinds, tags with bHideFlag, and rectangles less than 2 pixels tall get no flag.
    ''' </summary>
    Private Sub DrawFlag(ByVal nType As Integer, ByRef tRec As TypeRect)
        If moPicture Is Nothing Then Exit Sub
        If matTradingChevron(nType).bHideFlag Then Exit Sub

        Dim nCtrlColor, nBackColor As Integer
        Dim sFlag As String

        Select Case matTradingChevron(nType).nType
            Case enuChevronTypes.enuVirtual
                sFlag = "V"
            Case enuChevronTypes.enuOrder
                sFlag = "O"
            Case Else
                Exit Sub
        End Select

        If (mnColorBackground Or 0) > 0 Then
            nCtrlColor = &HFF000000
        Else
            nCtrlColor = &HFFFFFFFF
        End If
        nBackColor = &HFFFFFFFF

        If tRec.nBottom - tRec.nTop < 2 * mfOnePixelSizeY Then Exit Sub

        moPicture.Line(38, tRec.nRight, tRec.nTop - 1 * mfOnePixelSizeY, tRec.nRight + TextWidth(sFlag) + 3 * mfOnePixelSizeX, tRec.nBottom + 1 * mfOnePixelSizeY, nBackColor)
        moPicture.Line(22, tRec.nRight, tRec.nTop - 1 * mfOnePixelSizeY, tRec.nRight + TextWidth(sFlag) + 3 * mfOnePixelSizeX, tRec.nBottom + 1 * mfOnePixelSizeY, nCtrlColor)
        moPicture.ClipText(matTradingChevron(nType).afX(3) + 2 * mfOnePixelSizeX, matTradingChevron(nType).afY(3) + 1 * mfOnePixelSizeY, ETO_CLIPPED, tRec.nLeft + TextWidth(sFlag), tRec.nRight + TextWidth(sFlag) + 3 * mfOnePixelSizeX, tRec.nTop, tRec.nBottom, sFlag, &HFF000000, CObj(moFont))
    End Sub


    ''' <summary>
    ''' True only when nType1 is the higher slot, is available, and lists nType2 in its overlap
    ''' list. Overlaps are stored on the higher slot, so with nType1 &lt;= nType2 the result is
    ''' always False.
    ''' </summary>
    Private Function IsPaired(ByVal nType1 As Integer, ByVal nType2 As Integer) As Boolean
        Dim i As Integer = 0
        Dim bFoundMatch As Boolean = False

        If matTradingChevron(nType1).bAvailable Then
            If nType1 > nType2 Then
                Do While i < matTradingChevron(nType1).anOverlapPairs.Length - 1 And Not bFoundMatch
                    If matTradingChevron(nType1).anOverlapPairs(i) = nType2 Then
                        bFoundMatch = True
                    End If
                    i = i + 1
                Loop
            End If
        End If
        Return bFoundMatch

    End Function
    ''' <summary>
    ''' With bIsHigh, returns the smallest slot among nType and its recorded overlaps; otherwise
    ''' returns the largest. Example: slot 5 listing 3 and 1 gives 1 with bIsHigh and 5 without.
    ''' </summary>
    Private Function HighestOrLowestOverlap(ByVal nType As Integer, ByVal bIsHigh As Boolean) As Integer
        Dim i As Integer = 0
        Dim fPriSofar As Integer = nType

        Do While i < matTradingChevron(nType).anOverlapPairs.Length - 1
            If bIsHigh Then
                If matTradingChevron(nType).anOverlapPairs(i) < fPriSofar Then

                    fPriSofar = matTradingChevron(nType).anOverlapPairs(i)
                End If
            Else
                If matTradingChevron(nType).anOverlapPairs(i) > fPriSofar Then

                    fPriSofar = matTradingChevron(nType).anOverlapPairs(i)
                End If
            End If
            i = i + 1
        Loop
        Return fPriSofar
    End Function

    Private Function CheckOverlappingPrices(ByVal nType As Integer, ByRef fPrice As Single) As Integer
        'LookForRepeats, turns on the Repeat(n) function if chevron overlaps with another chevron.
        'True for each chevron overlapping. 
        Dim nIncr As Integer = 0
        Dim j, k, m, nHigher, nLower As Integer
        Dim fCurrentPriceX, fTitleY, fVolumeY As Single
        Dim bTop, bBottom As Boolean
        Dim bCont As Boolean
        ' Skipped while any slot above 0 is clicked, so a dragged tag does not restack the others;
        ' the function then returns 0.
        If Not GetClicked() > 0 Then
            Dim n As Single = 0.0
            fCurrentPriceX = moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma).tDevScale.fOriginX + 3 * mfOnePixelSizeX
            fTitleY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY
            fVolumeY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
            ' For each other available, unclipped, price-based slot not yet paired with this one,
            ' CheckPriceInRange tests whether the two outlines meet. On a meet with an unclicked
            ' tag, the lower slot is added to the higher slot's list, the lower slot's partners
            ' are inherited, and the higher slot takes the lower slot's Y so they stack. fPrice is
            ' clipped on every pass and written back to the caller.
            For k = 1 To matTradingChevron.Length - 1
                fPrice = ClipTradingChevron(fPrice, fVolumeY, fTitleY, bTop, bBottom)
                If bTop Then
                    m = 1
                ElseIf bBottom Then
                    m = 2
                Else
                    m = 0
                End If
                If matTradingChevron(k).bAvailable And Not matTradingChevron(k).bClipped And matTradingChevron(k).bPriceBased And _
                (k < nType Or (nType < k And Not IsPaired(k, nType))) AndAlso Not k = 0 And CheckPriceInRange(nType, k, n, bCont) Then
                    If Not matTradingChevron(k).bClicked Then
                        'but if one of fellows below it is clicked, 
                        'draw below as usual and don't do anything with the clicked
                        nIncr = nIncr + 1
                        If nType > k Then
                            nHigher = nType
                            nLower = k
                        Else
                            nHigher = k
                            nLower = nType
                        End If
                        ' Appending fills the free last slot and then grows the list by one, so a
                        ' free slot remains at the end.
                        matTradingChevron(nHigher).anOverlapPairs(matTradingChevron(nHigher).anOverlapPairs.Length - 1) = nLower
                        ReDim Preserve matTradingChevron(nHigher).anOverlapPairs(matTradingChevron(nHigher).anOverlapPairs.Length + 1 - 1)
                        matTradingChevron(nHigher).nRepeat = matTradingChevron(nHigher).nRepeat + 1

                        For j = 0 To matTradingChevron(nLower).anOverlapPairs.Length - 2
                            If Not ContainsOverlap(nHigher, matTradingChevron(nLower).anOverlapPairs(j)) Then

                                matTradingChevron(nHigher).anOverlapPairs(matTradingChevron(nHigher).anOverlapPairs.Length - 1) = matTradingChevron(nLower).anOverlapPairs(j)
                                ReDim Preserve matTradingChevron(nHigher).anOverlapPairs(matTradingChevron(nHigher).anOverlapPairs.Length + 1 - 1)
                                nIncr = nIncr + 1
                                matTradingChevron(nHigher).nRepeat = matTradingChevron(nHigher).nRepeat + 1
                            End If

                        Next
                        matTradingChevron(nHigher).fPriceDev2 = n
                    End If

                    ' The reserve on the clipped side grows to 3 pixels per overlap found in this
                    ' call, and never shrinks here.
                    If m = 1 Then
                        If mnMaxHeightTop > 3 * nIncr * mfOnePixelSizeY Then
                            'do nothing
                        Else
                            mnMaxHeightTop = 3 * nIncr * mfOnePixelSizeY
                        End If
                    ElseIf m = 2 Then
                        If mnMaxHeightBottom > 3 * nIncr * mfOnePixelSizeY Then
                            'do nothing
                        Else
                            mnMaxHeightBottom = 3 * nIncr * mfOnePixelSizeY
                        End If
                    End If
                End If
            Next

            ' SetTradingChevron clips again when this value is above 0.
            CheckOverlappingPrices = matTradingChevron(nType).nRepeat
        End If


    End Function

    ''' <summary>
    ''' True when nTypeToSearch is among the real entries (0 to Length-2) of nType's overlap list.
    ''' </summary>
    Private Function ContainsOverlap(ByVal nType As Integer, ByVal nTypeToSearch As Integer) As Boolean
        Dim i As Integer = 0
        Dim bFound As Boolean

        Do While i <= matTradingChevron(nType).anOverlapPairs.Length - 2
            If matTradingChevron(nType).anOverlapPairs(i) = nTypeToSearch Then
                bFound = True
                Exit Do
            End If
            i = i + 1

        Loop
        Return bFound

    End Function
    ''' <summary>
    ''' Decides whether two tags' outlines meet vertically. Each body's centre is the mean of its
    ''' afY(2) and afY(4). uNum widens the test, and a meet returns True with the lower slot's
    ''' fPriceDev2 in fUpdatedPrice.
    ''' </summary>
    Private Function CheckPriceInRange(ByVal nType As Integer, ByVal nChevronType As Integer, ByRef fUpdatedPrice As Single, ByRef bOverlap As Boolean) As Boolean
        Dim nHigherPos As Integer
        Dim nLowerPos As Integer
        Dim botNum As Integer
        Dim uNum As Single
        Dim fPriceDist As Single
        Dim fUserY As Single
        Dim fLowerPriceDev As Single
        Dim fCurrentPriceY1 As Single
        Dim fCurrentPriceY2 As Single
        Dim fVolumeY As Single
        Dim fTitleY As Single
        Dim bTop As Boolean
        Dim bBottom As Boolean
        If nType > nChevronType Then
            nLowerPos = nChevronType
            nHigherPos = nType
        Else
            nLowerPos = nType
            nHigherPos = nChevronType
        End If
        fCurrentPriceY1 = (matTradingChevron(nHigherPos).afY(2) + matTradingChevron(nHigherPos).afY(4)) / 2
        fCurrentPriceY2 = (matTradingChevron(nLowerPos).afY(2) + matTradingChevron(nLowerPos).afY(4)) / 2
        botNum = matTradingChevron(nHigherPos).nRepeat * 3 * mfOnePixelSizeY
        ' uNum starts as the repeats of the highest overlapping slot minus this slot's repeats, 3
        ' pixels each; 3 repeats against 1 gives 6 pixels.
        uNum = (matTradingChevron(HighestOrLowestOverlap(nHigherPos, False)).nRepeat * 3 * mfOnePixelSizeY) - (matTradingChevron(nHigherPos).nRepeat * 3 * mfOnePixelSizeY)
        ' Edge limits for this test: fVolumeY is fOriginY less one text row plus 2 pixels for
        ' every four non-price conditions, plus one such row; fTitleY is fOriginY + fHeight.
        fVolumeY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY - (mnNonPriceConditions \ 4 + 1) * (2 * mfOnePixelSizeY + TextHeight("AB"))
        fTitleY = moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fOriginY + moPicture.UserScales(enuScaleBoundaries.enuScaleBoundaryData).tDevScale.fHeight
        fLowerPriceDev = matTradingChevron(nLowerPos).fPriceDev2
        CScaling.ConvertCoordinates(moPicture.UserScales(enuUserScales.enuDataPlusTitleVolma), True, 0, fLowerPriceDev, fPriceDist, fUserY)
        fUserY = ClipTradingChevron(fUserY, fTitleY, fVolumeY, bTop, bBottom)

        ' When the lower tag's centre, pushed by a reserve, clips on that side, uNum becomes that
        ' reserve, or 0 if the higher slot's own repeats already cover it.
        ClipTradingChevron(fCurrentPriceY2 + mnMaxHeightBottom, fTitleY, fVolumeY, bTop, bBottom)
        If bBottom Then
            If botNum >= mnMaxHeightBottom Then
                uNum = 0
            Else
                uNum = mnMaxHeightBottom
            End If
        End If
        ClipTradingChevron(fCurrentPriceY2 - mnMaxHeightTop, fTitleY, fVolumeY, bTop, bBottom)
        If bTop Then
            If botNum >= mnMaxHeightTop Then
                uNum = 0
            Else
                uNum = mnMaxHeightTop
            End If
        End If
        ' Four meeting cases: the lower tag's afY(2) or afY(4) edge falls within the higher tag's
        ' body beyond its centre, or the higher tag's widened edges fall within the lower tag more
        ' than 2 units from its centre.
        If (matTradingChevron(nLowerPos).afY(2) > fCurrentPriceY1 And matTradingChevron(nLowerPos).afY(2) <= Math.Round(matTradingChevron(nHigherPos).afY(2)) + uNum) _
        Or (matTradingChevron(nLowerPos).afY(4) < fCurrentPriceY1 And matTradingChevron(nLowerPos).afY(4) >= Math.Round(matTradingChevron(nHigherPos).afY(4)) - uNum) _
        Or (matTradingChevron(nHigherPos).afY(2) + uNum > fCurrentPriceY2 + 2 And matTradingChevron(nHigherPos).afY(2) + uNum <= matTradingChevron(nLowerPos).afY(2)) _
        Or (matTradingChevron(nHigherPos).afY(4) - uNum < fCurrentPriceY2 - 2 And matTradingChevron(nHigherPos).afY(4) - uNum >= matTradingChevron(nLowerPos).afY(4)) Then

            fUpdatedPrice = fLowerPriceDev
            Return True

        End If
        Return False

    End Function

    ''' <summary>
    ''' Clamps a device Y into the band between two edges. Each edge is pulled inward by half
    ''' mnHeight plus one pixel and by its stacking reserve: mnMaxHeightBottom at the fVolumeY edge
    ''' and mnMaxHeightTop at the fTitleY edge. Exactly one flag is set when the value is clamped
    ''' and neither otherwise; the clamped or unchanged value is returned.
    ''' </summary>
    Private Function ClipTradingChevron(ByVal fPriceDev As Single, ByVal fTitleY As Single, ByVal fVolumeY As Single, ByRef bClippedTop As Boolean, ByRef bClippedBottom As Boolean) As Single
        Dim fNonPrice As Single

        ' Non-price boxes take (count \ 4 + 1) rows of text height plus 2 pixels from the fVolumeY
        ' edge; 5 conditions give 5 \ 4 + 1 = 2 rows.
        If mnNonPriceConditions > 0 Then
            fNonPrice = (mnNonPriceConditions \ 4 + 1) * (2 * mfOnePixelSizeY + TextHeight("AB"))
        Else
            fNonPrice = 0
        End If


        Dim fVolY As Single = fVolumeY - fNonPrice
        ' Example at one unit per pixel, with mnHeight 10, no reserves or non-price rows, and
        ' fVolumeY 500: the limit is 500 - (5 + 1) = 494, so an input of 498 returns 494 with
        ' bClippedBottom set.
        If fPriceDev >= fVolY - ((mnHeight / 2 + 1) * mfOnePixelSizeY + mnMaxHeightBottom) Then
            ClipTradingChevron = fVolY - ((mnHeight / 2 + 1) * mfOnePixelSizeY + mnMaxHeightBottom)
            bClippedBottom = True
            bClippedTop = False
        ElseIf fPriceDev <= fTitleY + ((mnHeight / 2 + 1) * mfOnePixelSizeY + mnMaxHeightTop) Then
            ClipTradingChevron = fTitleY + ((mnHeight / 2 + 1) * mfOnePixelSizeY + mnMaxHeightTop)
            bClippedTop = True
            bClippedBottom = False
        Else
            ClipTradingChevron = fPriceDev
            bClippedBottom = False
            bClippedTop = False
        End If

    End Function

    ''' <summary>
    ''' Measures with moFont, so Draw or ChevronAreaWidth must have set the font first.
    ''' </summary>
    Private Function TextHeight(ByVal sText As String) As Single
        Dim fTextHeight As Single
        fTextHeight = moPicture.TextHeightEx(sText, moFont)
        Return fTextHeight
    End Function

    Private Function TextWidth(ByVal sText As String) As Single
        Dim fTextWidth As Single
        fTextWidth = moPicture.TextWidthEx(sText, moFont)
        Return fTextWidth
    End Function


    ''' <summary>
    ''' Rebuilds the menu from the plan state queried at level 0. An unfinished plan gets close or
    ''' cancel, followed by apply, or orders and remove, when the plan's timeframe matches the
    ''' chart's. A completed plan offers only removal. Returns True whenever the picture is present.
    ''' </summary>
    Private Function InitializeChevronMenu(ByRef oChevronMenu As CContextMenu) As Boolean
        If moPicture Is Nothing Then Exit Function
        Dim oMenuItem As CMenuItem

        ' The previous menu content is disposed before a new root item is built.
        oChevronMenu.Dispose()
        oMenuItem = New CMenuItem
        oMenuItem.Initialize(TL("Chevron Menu"), "mnuChartMenu", False)
        Dim tInfo As ITradePlan.TypeTradePlanState
        tInfo = moTradePlanManager.TradePlanState(CType(moDP, CNSDPBase), 0)
        If Not tInfo.bCompleted Then
            If tInfo.bInPosition Then
                oMenuItem.AddItem(TL("Close Position"), "mnuClosePosition", False)
            Else
                oMenuItem.AddItem(TL("Cancel Order(s)"), "mnuClosePosition", False)
            End If
            If CType(moDP, CNSDPBase).Periodicity = tInfo.nPeriodicity And CType(moDP, CNSDPBase).Compression = tInfo.nCompression Then
                oMenuItem.AddItem("-", "mnuApplyTradePlanBreak", False)
                If tInfo.nNumSteps = 0 Then
                    oMenuItem.AddItem(TL("Apply Trade Plan"), "mnuApplyTradePlan", False)
                Else
                    oMenuItem.AddItem(TL("Orders"), "mnuEditTradePlan", False)
                    oMenuItem.AddItem(TL("Remove Trade Plan"), "mnuUnapplyTradePlan", False)
                End If
            End If
        Else
            oMenuItem.AddItem(TL("Remove Trade Plan"), "mnuUnapplyTradePlan", False)
        End If
        oChevronMenu.Initialize(oMenuItem)

        Return True
    End Function

    ''' <summary>
    ''' Plots each started step's virtual conditions into the stops buffer through moPlot, from the
    ''' bar where the condition was set or changed up to the step's end bar. It then marks the
    ''' completion bar of a finished plan and draws every child graph. Plotting requires a plan on
    ''' the chart's periodicity and compression.
    ''' </summary>
    Private Sub DrawStopsIntoBuffers(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim nRec, h, nColor, nNullifyingTPRec, nStartIndex As Integer
        Dim nTPUnderlyerLegID As Integer
        Dim tDispSet As INSDisplaySettings
        Dim fOrderLevel As Single
        Dim aoPositions() As CPositionInfo

        If moDP Is Nothing Then Exit Sub
        If CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Sub
        If mnStopsBuffer = 0 Then
            mnStopsBuffer = moPicture.CreateBuffer(Nothing, enuZOrder.enuZOrderMiddle, "TradePlanStops")
        End If
        moPicture.ClearBuffer(mnStopsBuffer)
        moPicture.EnableBuffer(mnStopsBuffer, True, 0)

        ' The system plot is created once through the graph manager and kept; later calls only
        ' Terminate(True) it before plotting again.
        If moPlot Is Nothing Then
            moPlot = CType(moGraphManager.CreateSystemPlot(moDP, CType(moDP, CNSDPBase).Periodicity, CType(moDP, CNSDPBase).Compression, "", "CTradePlanPlotManager", enuPlotType.enuPlotTypeTradePlans, "CTradePlanPlotManager", Me), CSystemPlotExBase)
            moPlot.Terminate(False)
            moPlot.ProgID = "CTradePlanPlotManager"
            moPlot.Initialize(Me, moDP, CType(moDP, CNSDPBase).Periodicity, CType(moDP, CNSDPBase).Compression, "", enuPlotType.enuPlotTypeTradePlans, enuPCDChartZone.enuChartZoneNone)
            moPlot.Name = "CTradePlanPlotManager"
        Else
            moPlot.Terminate(True)
        End If

        Dim tPlan As ITradePlan = moTradePlanManager.TradePlan(CType(moDP, CNSDPBase).Symbol, CType(moDP, CNSDPBase).Country, CType(moDP, CNSDPBase).Exchange, CType(moDP, CNSDPBase).SymbolType)
        If tPlan Is Nothing Then Exit Sub
        ' A plan on another timeframe is not plotted, but the buffer has already been cleared.
        If Not tPlan.Periodicity = CType(moDP, CNSDPBase).Periodicity Or Not tPlan.Compression = CType(moDP, CNSDPBase).Compression Then

            Exit Sub
        End If
        aoPositions = moTradePlanManager.GetPositionInfo(tPlan, CType(moDP, CNSDPBase))
        nTPUnderlyerLegID = tPlan.UnderlyerLegID

        tDispSet = moTemplate.GetDisplaySettings()
        If tPlan.Completed Then
            nNullifyingTPRec = COrderUtils.FindRecordByDate(CType(moDP, CNSDPBase), tPlan.CompletedDate)
        End If
        nColor = VTUtility70.CUtility.ReverseColor(tDispSet.LineColor("ChartOptions", "ColorTPMarkersBrokerage", Drawing.Color.White.ToArgb)) Or &HFF000000
        ' Steps run from 0 to the plan's current step inclusive; steps that have not started are
        ' skipped.
        For h = 0 To tPlan.CurrentStep
            Dim tStep As ITradeStep = tPlan.Steps(h)

            ' Each step's end bar starts at the completion bar of a finished plan, or at the last
            ' bar, and moves back to the earliest bar at which a condition was satisfied. With an
            ' end of 200 and conditions satisfied at 180 and 150, the end becomes 150; a date not
            ' found (-1) leaves it unchanged.
            If tPlan.Completed Then nStartIndex = nNullifyingTPRec Else nStartIndex = mnEndRec
            If tStep.Started Then
                Dim tCondition As ITradeCondition
                Dim temp As Integer
                For Each tCondition In tStep.Conditions
                    temp = nStartIndex
                    nStartIndex = COrderUtils.FindRecordByDate(CType(moDP, CNSDPBase), tCondition.DateSatisfied)
                    If nStartIndex > temp Or nStartIndex < 0 Then
                        nStartIndex = temp
                    End If
                Next
                ' The end stays below 0 only when its starting value was below 0; it then falls
                ' back to the last bar.
                If nStartIndex < 0 Then
                    nStartIndex = mnEndRec
                End If

                For Each tCondition In tStep.Conditions
                    ' Only virtual conditions and conditions of both kinds are plotted; each gets
                    ' a fresh signal set, which is reset after use.
                    If tCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual OrElse tCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then

                        Dim tSignal As New VTVotingEngine70.CSignals
                        ' A condition is plotted from its last modification when that came after
                        ' the step started, and from the step's start otherwise.
                        If DateTime.Compare(tCondition.DateModified, tStep.StartDate) > 0 Then
                            nRec = COrderUtils.FindRecordByDate(CType(moDP, CNSDPBase), tCondition.DateModified)
                        Else
                            nRec = COrderUtils.FindRecordByDate(CType(moDP, CNSDPBase), tStep.StartDate)
                        End If

                        ' Plotted only when the start bar exists and does not come after the
                        ' step's end bar.
                        If nRec >= 0 And nStartIndex >= nRec Then
                            ' Steps after the first use the plan's recent order level. fOrderLevel
                            ' is not reset between conditions, so step 0 plots at 0 and later
                            ' conditions reuse the last value read.
                            If h > 0 Then
                                fOrderLevel = tPlan.GetRecentOrderLevel(nTPUnderlyerLegID, CType(moDP, CNSDPBase), mnEndRec)

                            End If
                            Dim lSignal As enuSignals
                            If tPlan.LongSide Then
                                lSignal = enuSignals.enuSignalsLong
                            Else
                                lSignal = enuSignals.enuSignalsShort
                            End If
                            ' The signal pair is the entry, long or short by the plan's side, at
                            ' nRec with the order level and positions, and the exit at the step's
                            ' end bar.
                            tSignal.AddSignal(lSignal, fOrderLevel, nRec, aoPositions)
                            tSignal.AddSignal(enuSignals.enuSignalsExit, nStartIndex)
                            tCondition.Plot(CType(moDP, CNSDPBase), tSignal, moOTUtility.IndicatorLib, moPlot, tDispSet, Nothing, Nothing)
                        End If
                        tSignal.Reset()

                    End If
                Next
            End If
        Next

        ' A completed plan gets a vertical marker at its completion bar, in the step-marker
        ' colour.
        If tPlan.Completed Then
            If nNullifyingTPRec >= 0 Then
                CType(moPlot, CSystemPlotBase).PlotPriceVerticalMarker(nNullifyingTPRec, CType(moDP, CNSDPBase).High(nNullifyingTPRec), CType(moDP, CNSDPBase).Low(nNullifyingTPRec), System.Drawing.ColorTranslator.ToOle(Drawing.Color.FromArgb(nColor)), enuLineStyle.enuLineStyleTransparent, 1)
            End If

        End If

        Dim osubGraph As CGraphBase
        For Each osubGraph In mcolGraphs.Values
            osubGraph.Draw(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
        Next


    End Sub

    ''' <summary>
    ''' Blits every tag buffer, then the stops buffer, then the option-curve buffer; handles of 0
    ''' are skipped.
    ''' </summary>
    Friend Sub DrawBuffers()
        Dim tTradingChevron As TypeTradingChevron
        If moPicture Is Nothing Or matTradingChevron Is Nothing Then Exit Sub
        For Each tTradingChevron In matTradingChevron
            If Not tTradingChevron.nBuffer = 0 Then
                moPicture.DrawBuffer(tTradingChevron.nBuffer)
            End If
        Next
        If mnStopsBuffer <> 0 Then moPicture.DrawBuffer(mnStopsBuffer)
        If mnOptionCurvesBuffer <> 0 Then moPicture.DrawBuffer(mnOptionCurvesBuffer)
    End Sub
    ''' <summary>
    ''' Converts one curve's daily TBOs into the chart's TBOs. Points with a value of 0 or less, or
    ''' whose TBO equals the last accepted one, are skipped. On daily charts with a compression
    ''' other than 1, the TBO is used as is. Otherwise a fractional TBO is rounded up (1234.4
    ''' becomes 1235), turned into a date by the daily data, and kept only if that date is valid for
    ''' the chart's trade period. Outputs are written only when a point survives, which is also the
    ''' result.
    ''' </summary>
    Private Function OptionCurvesPreparation(ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal afCurves() As Single, ByVal afTBOs() As Single, ByVal oDailyDP As COTDPBase, ByVal oDP As COTDPBase, ByRef afX() As Single, ByRef afStockPrices() As Single) As Boolean
        Dim bValid As Boolean
        Dim i, n As Integer
        Dim dEnd As Date
        Dim fTBO As Single
        Dim fTBOLast As Single
        Dim afTemp As ArrayList
        Dim afPrices As ArrayList

        afPrices = New ArrayList
        afTemp = New ArrayList

        For n = 0 To afCurves.Length - 1

            If afCurves(n) > 0 AndAlso fTBOLast <> afTBOs(n) Then
                bValid = False
                If CType(oDP, CNSDPBase).Periodicity = enuPeriodicity.enuPeriodDaily AndAlso CType(oDP, CNSDPBase).Compression <> 1 Then

                    fTBO = afTBOs(n)
                    bValid = True
                Else
                    If Not Fix(afTBOs(n)) = afTBOs(n) Then
                        i = Fix(afTBOs(n)) + 1
                    Else
                        i = afTBOs(n)
                    End If
                    dEnd = oDailyDP.ConvertTBOToDate(i, CType(enuPeriodicity.enuPeriodDaily, enuPeriodicity), 1)
                    If oDP.TradePeriodPC.IsValidDate(dEnd) Then
                        fTBO = oDP.ConvertDateToTBO(dEnd, CType(oDP, CNSDPBase).Periodicity, CType(oDP, CNSDPBase).Compression)
                        bValid = True
                    End If
                End If
                If bValid Then
                    afTemp.Add(CType(afCurves(n), Single))
                    afPrices.Add(CType(fTBO, Single))

                    fTBOLast = fTBO
                End If
            End If
        Next
        If afPrices.Count > 0 Then

            afStockPrices = CType(afTemp.ToArray(GetType(System.Single)), Single())
            afX = CType(afPrices.ToArray(GetType(System.Single)), Single())
        End If
        Return (afPrices.Count > 0)
    End Function

    ''' <summary>
    ''' Draws the option profit/loss curves for the plan's positions into their own buffer. It
    ''' requires a template, an authorised options module, a symbol that supports options, and lab,
    ''' real or replay mode. Each curve is coloured by comparing its value with the position value
    ''' at entry.
    ''' </summary>
    Friend Sub DrawOptionCurvesIntoBuffer(ByVal tStateInfo As ITradePlan.TypeTradePlanState)
        Dim fX1() As Single
        Dim fY1() As Single
        Dim afX() As Single
        Dim afY() As Single
        Dim anCurveColor() As Integer
        Dim afValues() As Single
        Dim fYForMargin As Single
        Dim nCurveColor As Integer
        Dim nDSCTextColor As Long
        Dim oCalc As VTIndi70.CCalc_OptionP_LCurves 'Contains ALL Curves
        Dim oDailyDP As COTDPBase
        Dim dFont As stdole.Font = moFont
        If moTemplate Is Nothing Then Exit Sub

        If Not modTradePlanEngine.goSecurity.AuthorizedOptionsModule() Then Exit Sub
        If Not CType(moDP, CNSDPBase).SupportsOptions() Then Exit Sub
        If Not (goGlobals.Mode = enuMode.LAB_MODE _
        OrElse goGlobals.Mode = enuMode.REAL_MODE _
        OrElse goGlobals.Mode = enuMode.REPLAY_MODE) Then Exit Sub
        'enum colors into local vars
        nDSCTextColor = CUtility.ReverseColor(moTemplate.ColorText)
        If mnOptionCurvesBuffer = 0 Then
            mnOptionCurvesBuffer = moPicture.CreateBuffer(Nothing, enuZOrder.enuZOrderMiddle, "OptionCurves")
        End If
        moPicture.ClearBuffer(mnOptionCurvesBuffer)

        moPicture.EnableBuffer(mnOptionCurvesBuffer, True, 0)

        ' Curves are calculated on the symbol's daily data, whatever the chart's own periodicity.
        oDailyDP = CType(CType(moDP, CNSDPBase).GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1), COTDPBase)

        If Not CreateOptionCurves(tStateInfo.aoPositions, oDailyDP, moDP, tStateInfo, oCalc) Then Exit Sub

        If oCalc Is Nothing Then Exit Sub


        If oCalc.NumArrays = 0 Then Exit Sub

        afValues = oCalc.OptionCurvesValues

        ' A CChart supplies the curve colours and the chevron font from its template; other
        ' pictures use fixed green, yellow and red.
        If TypeOf moPicture Is VTCore70.CChart Then
            With CType(moPicture, VTCore70.CChart).Template
                dFont = .ChevronFont
                anCurveColor = New Integer() _
                {CUtility.ReverseColor(.ColorOptionCurveGain), _
                    CUtility.ReverseColor(.ColorOptionCurveBreakeven), _
                    CUtility.ReverseColor(.ColorOptionCurveLoss)}
            End With
        Else
            anCurveColor = New Integer() { _
                System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green), _
                System.Drawing.ColorTranslator.ToOle(Drawing.Color.Yellow), _
                System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)}
        End If

        Dim fScales As tScale
        moPicture.DrawScale = enuScaleBoundaries.enuScaleBoundaryData
        moPicture.GetScaleInfo(moPicture.DrawScale, True, fScales.fOriginX, fScales.fOriginY, fScales.fWidth, fScales.fHeight)
        fYForMargin = moPicture.YUserToDev(fScales.fOriginY + fScales.fHeight, enuScaleBoundaries.enuScaleBoundaryData)
        fYForMargin = moPicture.YDevToUser(fYForMargin, enuScaleBoundaries.enuScaleBoundaryData)

        Dim n, i As Integer
        Dim sText As String
        For n = 0 To oCalc.NumArrays - 1
            ' The calculation holds the Y arrays first and the matching X arrays NumArrays
            ' positions later.
            fY1 = oCalc.ArraySingleData(n)
            fX1 = oCalc.ArraySingleData(n + oCalc.NumArrays)

            If OptionCurvesPreparation(oCalc.OptionCurveSettings.dStartDate, oCalc.OptionCurveSettings.dEndDate, fY1, fX1, oDailyDP, moDP, afX, afY) Then
                If afX.Length > 1 Then
                    ' Example: with an entry value of 1.50 and a curve value of 1.53, the
                    ' difference of 0.03 is above 0.02, so the gain colour is used; values within
                    ' 0.02 either way take the breakeven colour.
                    If afValues(n) - oCalc.OptionCurveSettings.fPositionValueAtEntry > +0.02 Then
                        nCurveColor = anCurveColor(0)
                    ElseIf afValues(n) - oCalc.OptionCurveSettings.fPositionValueAtEntry < -0.02 Then
                        nCurveColor = anCurveColor(2)
                    Else
                        nCurveColor = anCurveColor(1)
                    End If
                    sText = oCalc.ArrayName(CShort(n))
                    ' The curve's name is written at its first point when that point lies below
                    ' fYForMargin.
                    If afY(0) < fYForMargin Then moPicture.Text(sText, afX(0) + 0.1, afY(0), 0, 0, nDSCTextColor, dFont, 0)
                    If oCalc.BooleanValue(n) Then moPicture.LineWidth = 2
                    ' Monthly charts get flat steps, with each segment staying at the Y of its
                    ' starting point; other charts get a polyline that may run into the margin.
                    If CType(moDP, CNSDPBase).Periodicity = enuPeriodicity.enuPeriodMonthly Then
                        For i = 0 To afX.Length - 2

                            moPicture.Line(0, afX(i), afY(i), afX(i + 1), afY(i), nCurveColor)
                        Next

                    Else
                        moPicture.PolyLineIntoMargin(afX, afY, afX.Length, nCurveColor)
                    End If

                    ' The width goes back to 1 after each curve, whether or not it was widened.
                    moPicture.LineWidth = 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the curve settings from the plan state and positions and runs the option P/L
    ''' calculation on the daily data. Returns False without touching oCalc when there are no
    ''' positions or step bars, when the current time is not on the chart in real or replay mode,
    ''' when a CChart has a date offset above 0, or when no position is an option.
    ''' </summary>
    Private Function CreateOptionCurves(ByVal aoPositions() As CPositionInfo, ByVal oDailyDP As COTDPBase, _
                                        ByVal oDP As COTDPBase, ByVal tStateInfo As ITradePlan.TypeTradePlanState, _
                                        ByRef oCalc As VTIndi70.CCalc_OptionP_LCurves) As Boolean
        Dim i As Integer
        Dim bContinue As Boolean
        If aoPositions Is Nothing Then Exit Function
        If tStateInfo.anStepRecs Is Nothing Then Exit Function
        Dim nDPIndex As Integer
        ' Real and replay modes value the stock at the bar of the current time; other modes use
        ' the last bar.
        If goGlobals.Mode = enuMode.REAL_MODE Or goGlobals.Mode = enuMode.REPLAY_MODE Then
            nDPIndex = CType(oDP, CNSDPBase).FindRecordByDate(goGlobals.OT_Now)
            If nDPIndex < 0 Then Exit Function
        Else
            nDPIndex = CType(oDP, CNSDPBase).NumRec - 1
        End If
        If TypeOf moPicture Is VTCore70.CChart Then
            If CType(moPicture, VTCore70.CChart).AdjustDateOffset > 0 Then Exit Function
        End If

        Dim oOptionCurvesInfo As TypeOptionCurvesInfo
        oOptionCurvesInfo.aoPositions = aoPositions
        oOptionCurvesInfo.fStockPrice = CType(oDP, CNSDPBase).Close(nDPIndex)
        ' The curve period starts at the plan's first step bar.
        oOptionCurvesInfo.dStartDate = CType(oDP, CNSDPBase).Date(tStateInfo.anStepRecs(0)) 'dTradePlanStartDate
        oOptionCurvesInfo.bDrawFixedLoss = tStateInfo.bLossCurve
        oOptionCurvesInfo.bDrawFixedProfit = tStateInfo.bProfitCurve
        oOptionCurvesInfo.fFixedLoss = tStateInfo.fLossCurve
        oOptionCurvesInfo.fFixedProfit = tStateInfo.fProfitCurve
        oOptionCurvesInfo.fCommissionPerContract = tStateInfo.fCurveCommissions
        oOptionCurvesInfo.bDirty = True

        For i = 0 To aoPositions.Length - 1
            ' A single option position among the positions is enough to go on.
            bContinue = (bContinue OrElse aoPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption)


        Next
        If Not bContinue Then Exit Function
        Dim afStockPrices() As Single = Nothing
        oCalc = oDailyDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationOptionPLCurve, enuTerm.enuTermNone, afStockPrices)


        oCalc.OptionCurveSettings = oOptionCurvesInfo

        Call oCalc.Calculate(oDailyDP, 0)

        CreateOptionCurves = True

    End Function

    ''' <summary>
    ''' Applies new settings to the named calculation of the given data, recalculating only when
    ''' bDirty is set; does nothing when the data has no such calculation.
    ''' </summary>
    Public Sub RecalculateCurves(ByVal tSettings As TypeOptionCurvesInfo, ByVal bDirty As Boolean, ByVal oDp As COTDPBase)
        Dim e As String = String.Empty
        Try
            Dim oCalc As VTIndi70.CCalc_OptionP_LCurves = oDp.GetCalculation("Option Profile/Loss Curves")
            If oCalc Is Nothing Then Exit Sub
            oCalc.OptionCurveSettings = tSettings
            If bDirty Then
                oCalc.Calculate(oDp, 0)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    ''' <summary>
    ''' Releases every tag buffer and the stops and option-curve buffers, setting their handles back
    ''' to 0 so the drawing methods create new ones. Does nothing without a picture, so it must run
    ''' before moPicture is cleared.
    ''' </summary>
    Private Sub DestroyBuffers()
        Dim j As Integer
        If Not moPicture Is Nothing Then
            If Not matTradingChevron Is Nothing Then
                For j = 0 To matTradingChevron.Length - 1
                    If matTradingChevron(j).nBuffer <> 0 Then
                        moPicture.DestroyBuffer(matTradingChevron(j).nBuffer)
                        matTradingChevron(j).nBuffer = 0
                    End If
                Next
            End If
            If mnStopsBuffer <> 0 Then
                moPicture.DestroyBuffer(mnStopsBuffer)
                mnStopsBuffer = 0
            End If
            If mnOptionCurvesBuffer <> 0 Then
                moPicture.DestroyBuffer(mnOptionCurvesBuffer)
                mnOptionCurvesBuffer = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a point of a picture's scale (from UserScales) from its user units into the device's
    ''' pixels, or back, as the chart itself does.
    ''' </summary>
    Private NotInheritable Class CScaling
        ''' <summary>
        ''' With bUserToDev, the point goes from the user scale, applying its log flag, to the
        ''' device scale. Otherwise it goes from the device scale to the user scale, with the log
        ''' flag applied on the user side.
        ''' </summary>
        Friend Shared Sub ConvertCoordinates(ByVal tScale As TypeUserScale, ByVal bUserToDev As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXOut As Single, ByRef fYOut As Single)
            With tScale
                If bUserToDev Then
                    CUtility.ScaleCoordinates(.tUserScale, .bLogScale, .tDevScale, False, fX, fY, fXOut, fYOut)
                Else
                    CUtility.ScaleCoordinates(.tDevScale, False, .tUserScale, .bLogScale, fX, fY, fXOut, fYOut)
                End If
            End With
        End Sub
    End Class

    ''' <summary>
    ''' True from the first MouseMove that moves a tag until MouseUp commits the drag.
    ''' </summary>
    Friend ReadOnly Property Dragging() As Boolean
        Get
            Return mbDragging
        End Get

    End Property

End Class
