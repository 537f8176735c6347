' Manages the chart's plot objects and draws clipped lines and boxes onto the chart picture. Each
' plot is a system-plot wrapper held in mcolPlots; a wrapper is created by SetupSystemPlot and
' refreshed by being terminated, given the current data provider moDP, and drawn again through
' PlotPlotObject. EditPlot ties a wrapper back to its entry in the chart template by position, so
' that edits made in the settings form are stored in moTemplate. Signals-based plots (stops,
' patterns, or children that report SignalsBased) and data-based plots are refreshed separately by
' UpdatePlots. The line helpers all end in DrawClipLine, which clips each segment before drawing.
#If DEBUG Then
#Const LOG_DIAGNOSTIC_DATA = 0
#Const SUPPORT_HIGH_RES_TIMER = 0
#Const SUPPORT_HIGH_RES_TIMER_MMT = 0
#End If

Imports VT.Base
Imports VTBase70
Imports VTGraphs70
Imports VTUtility70.modErrorHandler
Imports System.Math
Imports System.Runtime.InteropServices
Imports VTBase70.modOTError
Imports VTPatternEngine70
Imports VT.VV
Imports VT.VT
Imports VT.CAM
Imports VTUIControls70.CVTTaskGenerator
Imports VTUtility70

Imports VT.UI

Partial Public Class CChart
    ''' <summary>
    ''' Edits a plot in one of three ways. A plottable child is edited in the settings form and
    ''' written back into the template at its matching index. A stops plot opens the template editor
    ''' in the trades category. A patterns plot goes to the pattern editor. Any other plot type does
    ''' nothing.
    ''' </summary>
    Public Sub EditPlot(ByVal oSystemPlot As IOTSystemPlotEx, ByVal bCheckSwitchTemplate As Boolean)
        Dim sErrDescription As String = String.Empty
        Try
            'Show a form that allows the plottable to show its plot properties' dialog.
            'This is used instead of the other mechanism to allow control over the form's coordinates...
            Dim frmPPTemp As New frmPlottableSettings, nSysPlotIndex As Integer, oPlotTemplates As CPlotTemplateCollectionCore
            ' Both checks are needed before the CType below and before FindSystemPlotInTemplate,
            ' because that function casts the child to INSPlottable without checking it.
            If Not oSystemPlot.GetChild Is Nothing Then
                If TypeOf oSystemPlot.GetChild Is INSPlottable Then
                    'get the System Plot within the template...
                    nSysPlotIndex = FindSystemPlotInTemplate(oSystemPlot)
                    ' If no template entry matches (index -1), the form is never shown, so the
                    ' edit cannot write into the wrong slot.
                    If nSysPlotIndex < 0 Then Exit Sub
                    ' The rest of this block runs only when ShowForm returns True.
                    ' PreventShadows(False) below runs whether or not the form was accepted.
                    If frmPPTemp.ShowForm(oSystemPlot, Me) Then
                        goOTProcessCallback.PreventShadows(True)
                        'Only switch templates when we need to..
                        If bCheckSwitchTemplate Then
                            SwitchToCustomIfApplicable()
                        End If
                        'be sure to update the plot within the template
                        oPlotTemplates = New CPlotTemplateCollectionCore
                        ' GetPlots fills a separate collection. Changes made to it reach the
                        ' template only through the SetPlots call below.
                        moTemplate.GetPlots(oPlotTemplates)
                        'the plottable may actually use a new reference instead of the one
                        'that is current (since it has probably been edited)...
                        'Dispose of the child before overwriting it in the collection of plot templates.
                        If oPlotTemplates.Item(nSysPlotIndex).Plottable IsNot oSystemPlot.GetChild Then
                            ' The old plottable is disposed only when the form left a different
                            ' object on the system plot. If the reference is the same object,
                            ' disposing it would destroy the plottable that is about to be stored
                            ' again.
                            oPlotTemplates.Item(nSysPlotIndex).Plottable.Dispose()
                        End If
                        'Continue with the assignment
                        oPlotTemplates.Item(nSysPlotIndex).Plottable = CType(oSystemPlot.GetChild, INSPlottable)
                        ' This writes the updated list back into the template. The temporary
                        ' collection is then disposed, because the template now holds what it
                        ' needs.
                        moTemplate.SetPlots(oPlotTemplates)
                        oPlotTemplates.Dispose()
                        'update the graph/the screen
                        moTemplate.Refresh()
                    End If
                    goOTProcessCallback.PreventShadows(False)
                    Exit Sub
                End If
            End If
            ' Stops and patterns plots have no plottable child, so they take these dedicated
            ' editors. The template editor is given the application's .otd file path.
            If oSystemPlot.PlotType = enuPlotType.enuPlotTypeStops Then
                goChartTemplateMgr.EditTemplate(moTemplate, AppPath() & "\VisualTrader.otd", CChartTemplateMgr.enuTemplateCategory.enuTrades, goGlobals.Mode)
                Exit Sub
            ElseIf oSystemPlot.PlotType = enuPlotType.enuPlotTypePatterns Then
                goOTProcessCallback.EditPatterns()
                Exit Sub
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrDescription)
            ' The exception filter runs FilterNativeException before the stack unwinds, and that
            ' call fills sErrDescription. The exception is caught and logged only when the filter
            ' returns True; otherwise it propagates to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes either or both groups of plots against the current data provider. bSignalsBased
    ''' selects the signals-based plots and bDataBased selects the others. bRender asks for a
    ''' picture refresh afterwards.
    ''' </summary>
    Public Sub UpdatePlots(ByVal bRender As Boolean, ByVal bDataBased As Boolean, ByVal bSignalsBased As Boolean)
        Dim oSystemPlot As IOTSystemPlotEx
        Dim bSignals As Boolean, bPlotSelected As Boolean
        Dim bIsSignalsBased As Boolean
        Dim sErrDescription As String = String.Empty
        Try
            ' The flag is cleared before the moDP check, so a call made with no data provider
            ' still clears the pending-update request.
            mbNeedToUpdatePlots = False

            If Not moDP Is Nothing Then
                For Each oSystemPlot In mcolPlots
                    bIsSignalsBased = IsSignalsBasedPlot(oSystemPlot)
                    ' Example: with bDataBased=True and bSignalsBased=False, a stops plot has
                    ' bIsSignalsBased=True and bSignals=False, so it is skipped. A study whose
                    ' child reports SignalsBased=False is redrawn.
                    bSignals = Not bIsSignalsBased
                    'signals based plots only updated if bSignalsBased is True.
                    ' If bSignalsBased is true, do all signals based plots...
                    'do signals based or data based plots
                    If (bSignalsBased And bIsSignalsBased) Or (bDataBased And bSignals) Then
                        ' Terminate may reset selection, so the Selected state is saved first and
                        ' put back after the redraw. This keeps a highlighted plot highlighted.
                        bPlotSelected = oSystemPlot.Selected
                        ' The plot is rebuilt in a fixed order: terminate the old state, bind to
                        ' moDP, then draw. Drawing before rebinding would use the previous data
                        ' provider.
                        oSystemPlot.Terminate(True)
                        oSystemPlot.DP = CType(moDP, IOTDP)
                        PlotPlotObject(oSystemPlot)
                        oSystemPlot.Selected = bPlotSelected
                        ' mbDirtyGraphs marks that the graphs have changed.
                        mbDirtyGraphs = True
                    End If
                Next
                ' The picture is refreshed only when rendering was requested and a picture exists.
                ' Otherwise the caller is responsible for painting.
                If Not bRender Then Exit Sub
                If moPicture Is Nothing Then Exit Sub
                moPicture.Refresh()
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every plot held in the mcolSystemPlots and mcolFilterPlots dictionaries against
    ''' moDP. Unlike UpdatePlots, it keeps no selection state and does not refresh the picture.
    ''' </summary>
    Public Sub UpdateRightClickedItemPlots()
        Dim poSystemPlot As IOTSystemPlotEx
        Dim sErrDescription As String = String.Empty
        Try
            If Not moDP Is Nothing Then
                For Each poSystemPlot In mcolSystemPlots.Values
                    poSystemPlot.Terminate(True)
                    poSystemPlot.DP = CType(moDP, IOTDP)
                    PlotPlotObject(poSystemPlot)
                Next
                For Each poSystemPlot In mcolFilterPlots.Values
                    poSystemPlot.Terminate(True)
                    poSystemPlot.DP = CType(moDP, IOTDP)
                    PlotPlotObject(poSystemPlot)
                Next
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Ensures there is a single patterns plot in the price zone. It reuses the first one
    ''' FindExistingPlot returns, or creates and registers a new one. DrawStops and DrawTradePlans
    ''' follow the same steps for their own plot types.
    ''' </summary>
    Private Sub DrawPatterns(ByVal bUpdateOnly As Boolean, ByVal bDraw As Boolean)
        Dim oSystemPlot As IOTSystemPlotEx
        If moAnalyze Is Nothing Then Exit Sub
        oSystemPlot = FindExistingPlot(enuPlotType.enuPlotTypePatterns)
        ' In update-only mode a missing plot is not created. This lets callers refresh the plot
        ' without adding it to a chart that never showed it.
        If oSystemPlot Is Nothing And bUpdateOnly Then Exit Sub
        If oSystemPlot Is Nothing Then
            oSystemPlot = SetupSystemPlot(Nothing, "", "", enuPlotType.enuPlotTypePatterns, "DrawPatterns", enuPCDChartZone.enuChartZonePricePlot)
            mcolPlots.Add(oSystemPlot)
        Else
            ' Terminating the existing plot clears its previous drawing. If bDraw is False, the
            ' plot stays cleared until something calls PlotPlotObject for it.
            oSystemPlot.Terminate(True)
        End If
        'Should we call PlotPlotObject? Patterns are not live-data based.
        If bDraw Then PlotPlotObject(oSystemPlot)
    End Sub
    ''' <summary>
    ''' Same steps as DrawPatterns, applied to the stops plot.
    ''' </summary>
    Private Sub DrawStops(ByVal bUpdateOnly As Boolean, ByVal bDraw As Boolean)
        Dim oSystemPlot As IOTSystemPlotEx
        If moAnalyze Is Nothing Then Exit Sub
        oSystemPlot = FindExistingPlot(enuPlotType.enuPlotTypeStops)
        If oSystemPlot Is Nothing And bUpdateOnly Then Exit Sub
        If oSystemPlot Is Nothing Then
            oSystemPlot = SetupSystemPlot(Nothing, "", "", enuPlotType.enuPlotTypeStops, "DrawStops", enuPCDChartZone.enuChartZonePricePlot)
            mcolPlots.Add(oSystemPlot)
        Else
            oSystemPlot.Terminate(True)
        End If
        If bDraw Then PlotPlotObject(oSystemPlot)
    End Sub
    ''' <summary>
    ''' Same steps as DrawPatterns, applied to the trade-plans plot. The plot is named
    ''' "DrawTradePlan".
    ''' </summary>
    Private Sub DrawTradePlans(ByVal bUpdateOnly As Boolean, ByVal bDraw As Boolean)
        Dim oSystemPlot As IOTSystemPlotEx
        If moAnalyze Is Nothing Then Exit Sub
        oSystemPlot = FindExistingPlot(enuPlotType.enuPlotTypeTradePlans)
        If oSystemPlot Is Nothing And bUpdateOnly Then Exit Sub
        If oSystemPlot Is Nothing Then
            oSystemPlot = SetupSystemPlot(Nothing, "", "", enuPlotType.enuPlotTypeTradePlans, "DrawTradePlan", enuPCDChartZone.enuChartZonePricePlot)
            mcolPlots.Add(oSystemPlot)
        Else
            oSystemPlot.Terminate(True)
        End If
        If bDraw Then PlotPlotObject(oSystemPlot)
    End Sub


    ''' <summary>
    ''' Creates and initializes a new system plot wrapper but does not add it to mcolPlots. Callers
    ''' such as DrawPatterns add it themselves.
    ''' </summary>
    Private Function SetupSystemPlot(ByVal oChild As Object, ByVal sProgID As String, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal sPlottee As String, ByVal nChartZone As enuPCDChartZone) As IOTSystemPlotEx
        Dim oSystemPlot As IOTSystemPlotEx = New CSystemPlot

        If Not moDP Is Nothing Then
            oSystemPlot.Initialize(Me, moDP, mnPeriodicity, mnCompression, sCaption, nPlotType, nChartZone)
        Else
            ' Without a data provider, the plot is initialized with daily periodicity and
            ' compression 1 instead of the chart's own settings.
            oSystemPlot.Initialize(Me, moDP, enuPeriodicity.enuPeriodDaily, 1, sCaption, nPlotType, nChartZone)
        End If


        'this is done so that in a "single plot" situation,
        'the only chart zone that has non-zero space is the one that we
        'see...
        If nChartZone >= enuPCDChartZone.enuChartZonePlot1 And _
                nChartZone < enuPCDChartZone.enuChartZonePlotScale1 Then
            'mark the chart zone as visible (so that it is counted
            'within the number of plots, etc.).
            matPlotInfo(CInt(nChartZone)).bVisible = True
            ' Only zones from enuChartZonePlot1 up to, but not including, enuChartZonePlotScale1
            ' are counted. Each new plot in the zone increases nNumPlots.
            matPlotInfo(CInt(nChartZone)).nNumPlots += 1
            ' Only the first plot in a zone sets its height. Example: with mnNumFullPlots = 3,
            ' fHeightPercent = 1 / (3 + 5) = 0.125. Later plots in the same zone leave that height
            ' unchanged.
            If matPlotInfo(CInt(nChartZone)).nNumPlots = 1 Then matPlotInfo(CInt(nChartZone)).fHeightPercent = 1.0F / (mnNumFullPlots + 5)
        End If

        ' The child can be Nothing, as it is for patterns, stops and trade plans.
        ' IsSignalsBasedPlot and EditPlot both check for that case.
        oSystemPlot.SetChild(oChild)

        oSystemPlot.ProgID = sProgID
        oSystemPlot.Name = sPlottee

        Return oSystemPlot

    End Function

    ''' <summary>
    ''' Returns the first plot in mcolPlots with the given type, or Nothing if none matches. Later
    ''' plots of the same type are never returned.
    ''' </summary>
    Private Function FindExistingPlot(ByVal nPlotType As enuPlotType) As IOTSystemPlotEx
        Dim oSystemPlot As IOTSystemPlotEx

        FindExistingPlot = Nothing
        For Each oSystemPlot In mcolPlots
            If oSystemPlot.PlotType = nPlotType Then
                FindExistingPlot = oSystemPlot
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Finds a plot by comparing its child plottable to oPlottable with CompareTo = 0. Plots
    ''' without an INSPlottable child are skipped. The result is Nothing if nothing matches or if a
    ''' logged exception occurs.
    ''' </summary>
    Public Function FindSystemPlot(ByVal oPlottable As INSPlottable) As IOTSystemPlotEx
        Dim oSystemPlot As IOTSystemPlotEx
        Dim oChild As INSPlottable
        Dim sErrDescription As String = String.Empty
        Try
            FindSystemPlot = Nothing
            For Each oSystemPlot In mcolPlots
                If Not oSystemPlot.GetChild Is Nothing Then
                    If TypeOf oSystemPlot.GetChild Is INSPlottable Then
                        oChild = CType(oSystemPlot.GetChild, INSPlottable)
                        If oChild.CompareTo(oPlottable) = 0 Then
                            FindSystemPlot = oSystemPlot
                            Exit Function
                        End If
                    End If
                End If
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the zero-based index of the template entry that matches oSystemPlot, or -1 if none
    ''' does. The collection is copied from moTemplate and disposed on both return paths.
    ''' </summary>
    Private Function FindSystemPlotInTemplate(ByVal oSystemPlot As IOTSystemPlotEx) As Integer
        Dim oPlotTemplates As CPlotTemplateCollectionCore, nIndex As Integer, oTempPlotTemplate As CPlotTemplate

        oPlotTemplates = New CPlotTemplateCollectionCore
        moTemplate.GetPlots(oPlotTemplates)
        For nIndex = 0 To oPlotTemplates.Count - 1
            oTempPlotTemplate = oPlotTemplates.Item(nIndex)
            'modified so that the PlotArea checks out as well.  The
            'plot areas can only differ if we are using the custom chart and each
            'possibility has a unique created sub-plottable.  Previously, this resulted
            'in a bug if you had more than one template open and you loaded the same
            'custom chart in each workspace...
            'If it is a study/chart manipulator type of plot,
            'then don't check for the PlotArea...
            If oTempPlotTemplate.ProgID = oSystemPlot.ProgID And _
                    (oTempPlotTemplate.Type = oSystemPlot.PlotType And _
                    (oTempPlotTemplate.PlotArea = oSystemPlot.PlotArea Or _
                    oTempPlotTemplate.PlotArea = enuPCDChartZone.enuChartZoneNone)) Then
                ' A template entry matches only if ProgID, type and plot area all agree, and its
                ' plottable also compares equal. A template area of enuChartZoneNone matches any
                ' area. Callers must ensure the child is an INSPlottable.
                If oTempPlotTemplate.Plottable.CompareTo(CType(oSystemPlot.GetChild, INSPlottable)) = 0 Then
                    FindSystemPlotInTemplate = nIndex
                    oPlotTemplates.Dispose()
                    Exit Function
                End If
            End If
        Next
        ' No entry matched, so the copy is disposed and -1 is returned.
        If Not oPlotTemplates Is Nothing Then
            oPlotTemplates.Dispose()
        End If
        oPlotTemplates = Nothing
        FindSystemPlotInTemplate = -1
    End Function

    ''' <summary>
    ''' Stops and patterns plots always count as signals-based. Other plots take the value of their
    ''' child's SignalsBased property. A plot with no INSPlottable child falls through and returns
    ''' False.
    ''' </summary>
    Private Function IsSignalsBasedPlot(ByVal oPlot As IOTSystemPlotEx) As Boolean
        Dim oPlottable As INSPlottable
        If (oPlot.PlotType = enuPlotType.enuPlotTypeStops) Or _
                (oPlot.PlotType = enuPlotType.enuPlotTypePatterns) Then
            IsSignalsBasedPlot = True
        Else
            If Not oPlot.GetChild Is Nothing Then
                If TypeOf oPlot.GetChild Is INSPlottable Then
                    oPlottable = CType(oPlot.GetChild, INSPlottable)
                    IsSignalsBasedPlot = oPlottable.SignalsBased
                    Exit Function
                End If
            End If

        End If
    End Function
    'figure out what point is within the graph - on the boundary if need be
    Private Sub ValidateCoordinates(ByVal nChartArea As enuChartArea, ByRef fX As Single, ByRef fY As Single)
        ' Clamps the point into the device rectangle of the given chart area. The X and Y values
        ' are changed in place through ByRef.
        Dim fOriginX As Single, fOriginY As Single, fWidth As Single, fHeight As Single
        'THE USE OF SINGLES FOR X's IS REALLY QUESTIONABLE IT IS RISKY IF
        'ONLY LIMITED SIGFIGS ARE AVAILABLE
        fOriginX = CSng(matScales(CInt(nChartArea)).tDevScale.fOriginX)
        fOriginY = CSng(matScales(CInt(nChartArea)).tDevScale.fOriginY)
        fWidth = CSng(matScales(CInt(nChartArea)).tDevScale.fWidth)
        fHeight = CSng(matScales(CInt(nChartArea)).tDevScale.fHeight)
        ' X is kept between fOriginX and fOriginX + fWidth.
        If fX < fOriginX Then fX = fOriginX
        If fX > fOriginX + fWidth Then fX = fOriginX + fWidth
        ' Y is kept between fOriginY + fHeight and fOriginY. That range is consistent when fHeight
        ' is negative. Example: with origin 400 and height -300, Y = 450 becomes 400 and Y = 50
        ' becomes 100.
        If fY > fOriginY Then fY = fOriginY
        If fY < fOriginY + fHeight Then fY = fOriginY + fHeight
    End Sub
    'DrawClip
    Private Sub DrawClipLine(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer, ByVal lArea As enuChartArea, ByVal nLineStyle As enuLineStyle)
        DrawClipLine(False, fX1, fY1, fX2, fY2, lColor, lArea, nLineStyle)
    End Sub
    ''' <summary>
    ''' Draws a single segment in the given style, but only if ClipLine accepts it. The right edge
    ''' of the tech graph is passed to ClipLine as the limit.
    ''' </summary>
    Private Sub DrawClipLine(ByVal bAllowmargin As Boolean, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer, ByVal lArea As enuChartArea, ByVal nLineStyle As enuLineStyle)
        Dim fOriginX As Single, fOriginY As Single, lnTBORightDate As Integer

        If bAllowmargin Then
            ' When a margin is allowed, a negative lab-mode offset moves the right date later.
            ' Example: an offset of -3 adds 3, and then DateOffsetPixelToTBO() is subtracted from
            ' the result.
            lnTBORightDate = mlTBORightDate - CInt(VTUtility70.modUtility.TIIf(mfAdjustDateOffsetLabmode < 0, mfAdjustDateOffsetLabmode, 0.0F)) - DateOffsetPixelToTBO()
        Else
            lnTBORightDate = mlTBORightDate
        End If
        ' The right date is converted to the X pixel of the tech graph (fOriginX). ClipLine uses
        ' this X together with the endpoints.
        ConvertCoordinates(enuChartArea.enuTechGraph, True, lnTBORightDate, 0, fOriginX, fOriginY)
        ' Nothing is drawn when ClipLine returns False.
        If ClipLine(bAllowmargin, fOriginX, fX1, fY1, fX2, fY2, lArea) Then
            moPicture.LineStyle = nLineStyle
            moPicture.Line(0, fX1, fY1, fX2, fY2, lColor)
            ' The style is reset to solid so that later drawing calls are not left dashed.
            moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
        End If
    End Sub
    Private Sub DrawBox(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, _
                ByVal lColor As Integer, ByVal lArea As enuChartArea, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Integer)
        DrawBox(False, fX1, fY1, fX2, fY2, lColor, lArea, nLineStyle, nLineWidth)
    End Sub
    ''' <summary>
    ''' Draws a rectangle outline. For widths above 1 it stacks single-pixel outlines around the
    ''' original edges, and every edge goes through DrawClipLine.
    ''' </summary>
    Private Sub DrawBox(ByVal bAllowMargin As Boolean, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, _
            ByVal lColor As Integer, ByVal lArea As enuChartArea, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Integer)
        Dim lOffset As Integer, lLineOffset As Integer, fTemp As Single
        If nLineWidth > 1 Then
            'always draw upper left to lower right
            If fX1 > fX2 Then fTemp = fX2 : fX2 = fX1 : fX1 = fTemp
            If fY1 > fY2 Then fTemp = fY2 : fY2 = fY1 : fY1 = fTemp
            ' Odd offsets draw inward at offset \ 2, and even offsets draw outward at offset / 2.
            ' Example: width 3 draws the edges at 0 for offset 1, +1 for offset 2, and -1 for
            ' offset 3. The horizontal edges are lengthened by width \ 2 on each side so the
            ' corners are filled.
            For lOffset = 1 To nLineWidth
                If lOffset Mod 2 = 0 Then
                    lLineOffset = lOffset \ 2
                    DrawClipLine(bAllowMargin, fX1 - nLineWidth \ 2, fY1 - lLineOffset, fX2 + nLineWidth \ 2, fY1 - lLineOffset, lColor, lArea, nLineStyle)
                    ' The bottom edge extends one pixel further to the right than the top edge.
                    DrawClipLine(bAllowMargin, fX1 - nLineWidth \ 2, fY2 + lLineOffset, fX2 + nLineWidth \ 2 + 1, fY2 + lLineOffset, lColor, lArea, nLineStyle)
                    DrawClipLine(bAllowMargin, fX2 + lLineOffset, fY1 - nLineWidth \ 2, fX2 + lLineOffset, fY2 + nLineWidth \ 2, lColor, lArea, nLineStyle)
                    DrawClipLine(bAllowMargin, fX1 - lLineOffset, fY1 - nLineWidth \ 2, fX1 - lLineOffset, fY2 + nLineWidth \ 2, lColor, lArea, nLineStyle)
                Else
                    lLineOffset = -(lOffset \ 2)
                    DrawClipLine(bAllowMargin, fX1 - nLineWidth \ 2, fY1 - lLineOffset, fX2 + nLineWidth \ 2, fY1 - lLineOffset, lColor, lArea, nLineStyle)
                    DrawClipLine(bAllowMargin, fX1 - nLineWidth \ 2, fY2 + lLineOffset, fX2 + nLineWidth \ 2 + 1, fY2 + lLineOffset, lColor, lArea, nLineStyle)
                    DrawClipLine(bAllowMargin, fX2 + lLineOffset, fY1 - nLineWidth \ 2, fX2 + lLineOffset, fY2 + nLineWidth \ 2, lColor, lArea, nLineStyle)
                    DrawClipLine(bAllowMargin, fX1 - lLineOffset, fY1 - nLineWidth \ 2, fX1 - lLineOffset, fY2 + nLineWidth \ 2, lColor, lArea, nLineStyle)
                End If
            Next lOffset
        Else
            ' Widths of 1 or less draw the four edges once, exactly at the given corners.
            DrawClipLine(bAllowMargin, fX1, fY1, fX2, fY1, lColor, lArea, nLineStyle)
            DrawClipLine(bAllowMargin, fX1, fY2, fX2, fY2, lColor, lArea, nLineStyle)
            DrawClipLine(bAllowMargin, fX1, fY1, fX1, fY2, lColor, lArea, nLineStyle)
            DrawClipLine(bAllowMargin, fX2, fY1, fX2, fY2, lColor, lArea, nLineStyle)
        End If
    End Sub

    'DrawWidth
    'Does not check against logarythmic charts or option charts
    Private Sub DrawLineWidth(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, _
            ByVal lColor As Integer, ByVal lArea As enuChartArea, ByVal nLineStyle As enuLineStyle)
        DrawLineWidth(False, fX1, fY1, fX2, fY2, lColor, lArea, nLineStyle)
    End Sub
    ''' <summary>
    ''' Simulates a thick line. It draws parallel copies shifted perpendicular to the segment until
    ''' their distance reaches half of mnLineWidth. The nLineStyle argument is used, but the width
    ''' always comes from mnLineWidth.
    ''' </summary>
    Private Sub DrawLineWidth(ByVal bAllowMargin As Boolean, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, _
            ByVal lColor As Integer, ByVal lArea As enuChartArea, ByVal nLineStyle As enuLineStyle)
        Dim fM As Single, fB As Single, fD As Single, lOffsetLine As Integer, tP1 As tPoint, tp2 As tPoint

        ' Truncating Y keeps the offset copies on whole-pixel rows, so neighbouring copies line
        ' up.
        fY1 = Fix(fY1)
        fY2 = Fix(fY2)

        ' For a vertical segment, fM is left at 0. The steep branch below then shifts the copies
        ' purely along X, which is perpendicular to a vertical segment.
        If fX1 - fX2 <> 0 Then
            'slope, intercept
            fM = (fY1 - fY2) / (fX1 - fX2)
            fB = (fX1 * fY2 - fX2 * fY1) / (fX1 - fX2)
        End If
        ' For a segment steeper than it is wide, fM becomes the perpendicular slope. Each copy
        ' steps 1 in X and fM in Y away from the original.
        If Abs(fX1 - fX2) < Abs(fY1 - fY2) Then
            If fM <> 0 Then fM = -1 / fM
            lOffsetLine = 0
            Do
                tP1.fX = fX1 + lOffsetLine
                tP1.fY = fM * (tP1.fX - fX1) + fY1
                tp2.fX = fX2 + lOffsetLine
                tp2.fY = fM * (tp2.fX - fX2) + fY2
                fD = DistPointToLine(fX1, fY1, tP1.fX, tP1.fY, tp2.fX, tp2.fY)
                ' The stop tests use Fix(fD). Example: with mnLineWidth 4 on a flat line, copies
                ' are drawn at offsets 0, +1, +2, -0 and -1, then the loop stops at -2 because 2
                ' >= 2.
                If Fix(fD) > mnLineWidth / 2 Then Exit Do
                DrawClipLine(bAllowMargin, tP1.fX, tP1.fY, tp2.fX, tp2.fY, lColor, lArea, nLineStyle)
                ' The extra ±1 copies fill pixel gaps between neighbouring offset lines while they
                ' are still inside half the width.
                If Fix(fD) + 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX, tP1.fY + 1, tp2.fX, tp2.fY + 1, lColor, lArea, nLineStyle)
                If Fix(fD) - 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX, tP1.fY - 1, tp2.fX, tp2.fY - 1, lColor, lArea, nLineStyle)
                ' The mirror copy on the other side uses >= instead of >, so that side can end one
                ' offset earlier.
                tP1.fX = fX1 - lOffsetLine
                tP1.fY = fM * (tP1.fX - fX1) + fY1
                tp2.fX = fX2 - lOffsetLine
                tp2.fY = fM * (tp2.fX - fX2) + fY2
                fD = DistPointToLine(fX1, fY1, tP1.fX, tP1.fY, tp2.fX, tp2.fY)
                If Fix(fD) >= mnLineWidth / 2 Then Exit Do
                DrawClipLine(bAllowMargin, tP1.fX, tP1.fY, tp2.fX, tp2.fY, lColor, lArea, nLineStyle)
                If Fix(fD) - 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX, tP1.fY - 1, tp2.fX, tp2.fY - 1, lColor, lArea, nLineStyle)
                If Fix(fD) + 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX, tP1.fY + 1, tp2.fX, tp2.fY + 1, lColor, lArea, nLineStyle)
                lOffsetLine += 1
            Loop
        Else
            ' For a shallow segment, each copy steps 1 in Y and -fM in X. That direction is
            ' perpendicular to a line of slope fM.
            lOffsetLine = 0
            Do
                tP1.fY = fY1 + lOffsetLine
                tP1.fX = fX1 + fM * (fY1 - tP1.fY)
                tp2.fY = fY2 + lOffsetLine
                tp2.fX = fX2 + fM * (fY2 - tp2.fY)
                fD = DistPointToLine(fX1, fY1, tP1.fX, tP1.fY, tp2.fX, tp2.fY)
                If Fix(fD) > mnLineWidth / 2 Then Exit Do
                DrawClipLine(bAllowMargin, tP1.fX, tP1.fY, tp2.fX, tp2.fY, lColor, lArea, nLineStyle)
                If Fix(fD) + 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX + 1, tP1.fY, tp2.fX + 1, tp2.fY, lColor, lArea, nLineStyle)
                If Fix(fD) - 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX - 1, tP1.fY, tp2.fX - 1, tp2.fY, lColor, lArea, nLineStyle)
                tP1.fY = fY1 - lOffsetLine
                tP1.fX = fX1 + fM * (fY1 - tP1.fY)
                tp2.fY = fY2 - lOffsetLine
                tp2.fX = fX2 + fM * (fY2 - tp2.fY)
                fD = DistPointToLine(fX1, fY1, tP1.fX, tP1.fY, tp2.fX, tp2.fY)
                If Fix(fD) >= mnLineWidth / 2 Then Exit Do
                DrawClipLine(bAllowMargin, tP1.fX, tP1.fY, tp2.fX, tp2.fY, lColor, lArea, nLineStyle)
                If Fix(fD) + 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX + 1, tP1.fY, tp2.fX + 1, tp2.fY, lColor, lArea, nLineStyle)
                If Fix(fD) - 1 < mnLineWidth / 2 Then _
                        DrawClipLine(bAllowMargin, tP1.fX - 1, tP1.fY, tp2.fX - 1, tp2.fY, lColor, lArea, nLineStyle)
                ' Each pass widens the line by one offset on both sides. The loop ends only
                ' through the distance tests above.
                lOffsetLine += 1
            Loop
        End If
    End Sub

End Class
