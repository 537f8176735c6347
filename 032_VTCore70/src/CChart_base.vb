' Implements the chart's IOTPicture drawing surface. Each drawing call takes points in the user
' scale of the current draw area (mlDrawScale), converts them to screen coordinates with
' ConvertCoordinates, clips or skips them against that area's device scale or the visible date
' range (mlTBOLeftDate to mlTBORightDate), and then forwards them to moPicture. When mlDrawScale
' is enuChartAreaZMin, the text, signal and texture calls treat the coordinates as screen
' coordinates and clip against mlGraphScale's area. The file also holds coordinate conversions
' (scale 63 goes to moPicture.ScaleScreenCoordinates), default graph settings stored as INI blobs
' keyed by graph type, graph change and selection notifications, and a refresh that redraws the
' graphs and then shows the buffers.
Imports VTBase70
Imports VTUtility70
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Imports VTUtility70.CWindow

Public Partial Class CChart
    Implements VTBase70.INSChart, VTBase70.IOTGraph, VTBase70.IOTDataNotify, VTBase70.IOTAnalyzeNotify, VTBase70.IOTPicture, VTBase70.IOTGraphManager, VTBase70.IOTGraphNotify, IDisposable

#Region " IOTPicture support "

    ''' <summary>
    ''' Draws a polyline whose segments each have their own color. It uses the same range search,
    ''' clamping and width emulation as PolyLine, but has no margin option and passes the per-point
    ''' colors along. Label records the last step reached so that the Catch block can log where it
    ''' failed before it rethrows.
    ''' </summary>
    Private Sub IOTPicture_PolyLineWithColors(ByRef afX() As Single, ByRef afY() As Single, ByVal lNumPoints As Integer, ByRef alColors() As Integer) Implements VTBase70.IOTPicture.PolyLineWithColors

        Dim alPtsX() As Single
        Dim alPtsY() As Single
        Dim alPtsC() As Integer

        Dim fTop As Single
        Dim fBot As Single
        Dim lCntr As Integer
        Dim lPtCount As Integer
        Dim lZnCount As Integer
        Dim lZeCount As Integer
        Dim bPositive As Boolean
        Dim lWidth As Integer
        Dim Label As Integer

        Try

            Label = 14
            If (lNumPoints < 2) Then Exit Sub

            ' -1 means "not found". The first visible index (lZeCount) must be set before any
            ' index can count as the last visible one (lZnCount).
            lZeCount = -1
            lZnCount = -1
            For lCntr = 0 To lNumPoints - 1
                ' The first visible point is the first one at or after the left date whose Y lies
                ' strictly between FLT_FLOOR and FLT_CEIL. For example, with Y values {FLT_FLOOR,
                ' 5, 6} and all X values in range, lZeCount = 1 and lZnCount = 2.
                If lZeCount = -1 And afX(lCntr) >= mlTBOLeftDate And afY(lCntr) > FLT_FLOOR And afY(lCntr) < FLT_CEIL Then
                    lZeCount = lCntr
                End If
                ' lZnCount keeps moving to the last index whose X is at or before the right date.
                ' Points after the first visible one are not checked against FLT_FLOOR or
                ' FLT_CEIL, so such values are clamped below instead of skipped.
                If lZeCount > -1 And afX(lCntr) <= mlTBORightDate Then
                    lZnCount = lCntr
                End If
            Next

            ' A line needs at least two points inside the range. If the range holds only one
            ' point, or none, nothing is drawn.
            If lZeCount = -1 Or lZnCount = -1 Or lZnCount - lZeCount + 1 < 2 Then Exit Sub

            Label = 1
            'Get the top and bottom of the user scale.
            fTop = matScales(mlDrawScale).tUserScale.fOriginY + matScales(mlDrawScale).tUserScale.fHeight
            Label = 11
            fBot = matScales(mlDrawScale).tUserScale.fOriginY


            Label = 12
            ' The buffers are sized for every input point, but only the first lPtCount entries are
            ' filled. The count passed to moPicture is lPtCount, so the unused tail is ignored.
            ReDim alPtsX(lNumPoints - 1)
            Label = 13
            ReDim alPtsY(lNumPoints - 1)
            ReDim alPtsC(lNumPoints - 1)


            Label = 2
            ' Converts each point in the visible range, with Y clamped to [fBot, fTop], and copies
            ' that point's color to the same output slot.
            For lCntr = lZeCount To lZnCount
                If afY(lCntr) > fTop Then
                    ConvertCoordinates(mlDrawScale, True, afX(lCntr), fTop, alPtsX(lPtCount), alPtsY(lPtCount))
                ElseIf afY(lCntr) < fBot Then
                    ConvertCoordinates(mlDrawScale, True, afX(lCntr), fBot, alPtsX(lPtCount), alPtsY(lPtCount))
                Else
                    ConvertCoordinates(mlDrawScale, True, afX(lCntr), afY(lCntr), alPtsX(lPtCount), alPtsY(lPtCount))
                End If
                alPtsC(lPtCount) = alColors(lCntr)
                lPtCount = lPtCount + 1
            Next lCntr

            Label = 3

            moPicture.LineStyle = mnLineStyle

            ' Plot the line using the final point coordinates.
            Label = 4
            moPicture.PolyLineWithColors(alPtsX, alPtsY, lPtCount, alPtsC)
            Label = 5
            ' Line width is emulated by redrawing the line shifted vertically. The shift adds -1,
            ' +2, -3, +4 … to Y in turn, so with mnLineWidth = 5 the copies sit at offsets 0, -1,
            ' +1, -2 and +2 screen units.
            For lWidth = 1 To mnLineWidth - 1
                bPositive = ((lWidth Mod 2) = 0)
                For lCntr = 0 To lPtCount - 1
                    alPtsY(lCntr) = alPtsY(lCntr) + VTUtility70.modUtility.TIIf(bPositive, lWidth, -lWidth)
                Next lCntr
                moPicture.PolyLineWithColors(alPtsX, alPtsY, lPtCount, alPtsC)
            Next lWidth

            Label = 6
            ' The line style is put back to solid so that drawing calls made after this one are
            ' not affected by mnLineStyle.
            moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
            Label = 7
        Catch ex As Exception
            ' Logs the failing step and the range, count and scale values before the exception is
            ' rethrown to the caller.
            modOTError.Log("PolyLineWithColors: Label: " & CStr(Label))
            modOTError.Log("PolyLineWithColors: " & CStr(lNumPoints) & "; " & CStr(lZeCount) & "; " & CStr(lZnCount) & "; " & CStr(lPtCount) & "; " & CStr(fBot) & "; " & CStr(fTop) & "; " & CStr(mlDrawScale))
            modOTError.Log("PolyLineWithColors: " & CStr(matScales(mlDrawScale).tUserScale.fOriginY) & "; " & CStr(matScales(mlDrawScale).tUserScale.fHeight))
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same as PolyLine, but the line may run past the right date into the right margin up to
    ''' lMarginRight.
    ''' </summary>
    Private Sub IOTPicture_PolyLineIntoMargin(ByRef afX() As Single, ByRef afY() As Single, ByVal nNumPoints As Integer, ByVal nColor As Integer) Implements VTBase70.IOTPicture.PolyLineIntoMargin

        Call PolyLine(True, afX, afY, nNumPoints, nColor)

    End Sub

    ''' <summary>
    ''' Standard polyline: the line stops at the right visible date.
    ''' </summary>
    Private Sub IOTPicture_PolyLine(ByRef afX() As Single, ByRef afY() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer) Implements VTBase70.IOTPicture.PolyLine
        Call PolyLine(False, afX, afY, lNumPoints, lColor)
    End Sub

    ''' <summary>
    ''' Shared body of both polyline entry points. bAllowMargin selects the right X limit:
    ''' lMarginRight when True, mlTBORightDate when False.
    ''' </summary>
    Private Sub PolyLine(ByVal bAllowMargin As Boolean, ByRef afX() As Single, ByRef afY() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer)

        Dim alPtsX() As Single
        Dim alPtsY() As Single

        Dim fTop As Single

        Dim fBot As Single
        Dim lPtCount As Integer
        Dim lCntr As Integer
        Dim lZnCount As Integer
        Dim lZeCount As Integer
        Dim bPositive As Boolean
        Dim lWidth As Integer
        Dim lMarginRight As Integer

        ' The margin limit extends the right date by the size of a negative
        ' mfAdjustDateOffsetLabmode and then subtracts DateOffsetPixelToTBO(). For example, with a
        ' right date of 500 and an offset of -3.6, CInt gives -4, so the limit is 504 -
        ' DateOffsetPixelToTBO(). A positive offset adds nothing. This line runs before the Try
        ' block, so any failure here is not logged by the handler below.
        lMarginRight = mlTBORightDate - CInt(VTUtility70.modUtility.TIIf((mfAdjustDateOffsetLabmode < 0.0F), mfAdjustDateOffsetLabmode, 0.0F)) - DateOffsetPixelToTBO()

        Try

            If (lNumPoints < 2) Then Exit Sub

            lZeCount = -1
            lZnCount = -1
            For lCntr = 0 To lNumPoints - 1
                ' The first visible point must be at or after the left date and have Y strictly
                ' between FLT_FLOOR and FLT_CEIL. AndAlso stops checking once lZeCount has been
                ' set.
                If (lZeCount = -1 AndAlso afX(lCntr) >= mlTBOLeftDate AndAlso afY(lCntr) > FLT_FLOOR AndAlso afY(lCntr) < FLT_CEIL) Then
                    lZeCount = lCntr
                End If
                If (bAllowMargin) Then
                    If (lZeCount > -1 AndAlso afX(lCntr) <= lMarginRight) Then
                        lZnCount = lCntr
                    End If
                Else
                    If (lZeCount > -1 AndAlso afX(lCntr) <= mlTBORightDate) Then
                        lZnCount = lCntr
                    End If
                End If
            Next

            ' At least two points must fall between the first and last visible indexes. Otherwise
            ' the call returns without drawing.
            If lZeCount = -1 Or lZnCount = -1 Or lZnCount - lZeCount + 1 < 2 Then Exit Sub

            'Get the top and bottom of the user scale.
            fTop = matScales(mlDrawScale).tUserScale.fOriginY + matScales(mlDrawScale).tUserScale.fHeight

            fBot = matScales(mlDrawScale).tUserScale.fOriginY

            ' Only the first lPtCount slots are filled and passed on. The arrays are sized to the
            ' full input count.
            ReDim alPtsX(lNumPoints - 1)

            ReDim alPtsY(lNumPoints - 1)

            'Convert data points into screen coordinates.

            For lCntr = lZeCount To lZnCount
                If afY(lCntr) > fTop Then
                    ConvertCoordinates(mlDrawScale, True, afX(lCntr), fTop, alPtsX(lPtCount), alPtsY(lPtCount))
                ElseIf afY(lCntr) < fBot Then
                    ConvertCoordinates(mlDrawScale, True, afX(lCntr), fBot, alPtsX(lPtCount), alPtsY(lPtCount))
                Else
                    ConvertCoordinates(mlDrawScale, True, afX(lCntr), afY(lCntr), alPtsX(lPtCount), alPtsY(lPtCount))
                End If
                lPtCount = lPtCount + 1
            Next lCntr

            ' Plot the line using the final point coordinates.

            moPicture.LineStyle = mnLineStyle

            ' The color is ORed with mlEXITCOLOR on every pass, including the extra width passes
            ' below.
            moPicture.PolyLine(alPtsX, alPtsY, lPtCount, lColor Or mlEXITCOLOR)

            ' Each extra pass shifts the already shifted Y values by alternating -lWidth and
            ' +lWidth. This builds copies at 0, -1, +1, -2, +2 … screen units around the original
            ' line.
            For lWidth = 1 To mnLineWidth - 1
                bPositive = ((lWidth Mod 2) = 0)
                For lCntr = 0 To lPtCount - 1
                    alPtsY(lCntr) = alPtsY(lCntr) + VTUtility70.modUtility.TIIf(bPositive, lWidth, -lWidth)
                Next lCntr
                moPicture.PolyLine(alPtsX, alPtsY, lPtCount, lColor Or mlEXITCOLOR)
            Next lWidth

            moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
        Catch ex As Exception
            modOTError.Log("PolyLine: " & CStr(lNumPoints) & "; " & CStr(lZeCount) & "; " & CStr(lZnCount) & "; " & CStr(lPtCount) & "; " & CStr(fBot) & "; " & CStr(fTop) & "; " & CStr(mlDrawScale))
            modOTError.Log("PolyLine: " & CStr(matScales(mlDrawScale).tUserScale.fOriginY) & "; " & CStr(matScales(mlDrawScale).tUserScale.fHeight))
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Draws text at a user-scale point, anchors it according to the bits of nFormat, and clips its
    ''' box to the chart area before drawing. Empty text returns at once.
    ''' </summary>
    Private Sub IOTPicture_Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal fTextWidth As Single, ByVal fTextHeight As Single, ByVal vColor As Object, ByVal vFont As Object, ByVal nFormat As enuTextFormat) Implements VTBase70.IOTPicture.Text
        If Len(sText) = 0 Then Exit Sub

        Dim bOutOfArea As Boolean
        Dim bLeft As Boolean
        Dim bRight As Boolean
        Dim bAbove As Boolean
        Dim bBelow As Boolean
        Dim fUserX As Single
        Dim ftmpX As Single
        Dim fUserY As Single
        Dim ftmpY As Single
        Dim ftmpLeft As Single
        Dim ftmpRight As Single
        Dim ftmpTop As Single
        Dim ftmpBottom As Single
        Dim fClipLeft As Single
        Dim fClipTop As Single
        Dim tText As CChart.tPoint
        Dim tAreaScreen As tScale
        Dim eChartArea As enuChartArea
        Dim gFont As stdole.Font
        Dim lDefaultColor As Integer

        ' A System.Drawing.Color is turned into its ARGB value and passed through ReverseColor.
        ' Any other color value is read as an integer and ORed with mlEXITCOLOR.
        If Not vColor Is Nothing Then
            If TypeOf (vColor) Is System.Drawing.Color Then
                vColor = VTUtility70.CUtility.ReverseColor(CType(vColor, System.Drawing.Color).ToArgb())
            Else
                vColor = CInt(vColor) Or mlEXITCOLOR
            End If
        ElseIf ((mlColorBackground - mlEXITCOLOR) Or &HFF0F0F0F) = &HFF0F0F0F Then
            lDefaultColor = &HFFF0F0F0
            vColor = lDefaultColor
        End If

        If vFont Is Nothing Then
            gFont = moFont
        Else
            gFont = CType(vFont, stdole.Font)
        End If

        ' A zero or too-small box is widened to the measured text. The measurement uses
        ' gFont, the font the text is drawn with.
        If (fTextWidth = 0 Or fTextWidth < moPicture.TextWidthEx(sText, gFont)) Then
            fTextWidth = moPicture.TextWidthEx(sText, gFont)
        End If

        If (fTextHeight = 0 Or fTextHeight < moPicture.TextHeightEx(sText, gFont)) Then
            fTextHeight = moPicture.TextHeightEx(sText, gFont)
        End If

        ' enuChartAreaZMin means the coordinates are already in screen terms. In that case there
        ' is no conversion, and clipping uses the mlGraphScale area instead of the draw scale.
        If mlDrawScale <> enuChartArea.enuChartAreaZMin Then
            eChartArea = mlDrawScale
            ConvertCoordinates(mlDrawScale, True, fX, fY, tText.fX, tText.fY)
        Else
            eChartArea = mlGraphScale
            tText.fX = fX
            tText.fY = fY
        End If

        ' Bit 2 moves the anchor to the text's right edge, and otherwise bit 1 centers it
        ' horizontally. Bit 8 moves it to the bottom, and otherwise bit 4 centers it vertically.
        ' For example, X = 100, width 40 and bit 1 give a left edge of 80.
        If (nFormat And 2) = 2 Then
            tText.fX = tText.fX - fTextWidth
        ElseIf (nFormat And 1) = 1 Then
            tText.fX = tText.fX - fTextWidth / 2
        End If
        If (nFormat And 8) = 8 Then
            tText.fY = tText.fY - fTextHeight
        ElseIf (nFormat And 4) = 4 Then
            tText.fY = tText.fY - fTextHeight / 2
        End If

        ' The area's device scale, after MakeScreenScale, gives the bounding box that the text
        ' rectangle is compared against.
        tAreaScreen = matScales(eChartArea).tDevScale
        MakeScreenScale(tAreaScreen)
        ftmpLeft = tText.fX
        ftmpTop = tText.fY
        ftmpRight = ftmpLeft + fTextWidth
        ftmpBottom = ftmpTop + fTextHeight

        fUserX = tAreaScreen.fOriginX
        fUserY = tAreaScreen.fOriginY
        ftmpX = fUserX + tAreaScreen.fWidth
        ftmpY = fUserY + tAreaScreen.fHeight
        ' The text is out of area if any edge crosses the area, even by a fraction.
        bOutOfArea = ftmpLeft < fUserX Or ftmpRight > ftmpX Or ftmpTop < fUserY Or ftmpBottom > ftmpY

        bLeft = ftmpLeft < fUserX
        bRight = ftmpRight > ftmpX
        bAbove = ftmpTop < fUserY
        bBelow = ftmpBottom > ftmpY

        fClipLeft = ftmpLeft
        fClipTop = ftmpTop

        ' All fifteen combinations of crossed edges are handled. A crossed left or top edge moves
        ' the clip origin onto the area edge, and each crossed side shortens the width or height
        ' to the overlap. For example, with the area at X 0..200 and text at 190..230, bRight
        ' alone gives a width of 200 - 190 = 10.
        If bLeft And Not bAbove And Not bRight And Not bBelow Then
            fClipLeft = fUserX
            fTextWidth = ftmpRight - fClipLeft
        ElseIf Not bLeft And bAbove And Not bRight And Not bBelow Then
            fClipTop = fUserY
            fTextHeight = ftmpBottom - fClipTop
        ElseIf Not bLeft And Not bAbove And bRight And Not bBelow Then
            fTextWidth = ftmpX - fClipLeft
        ElseIf Not bLeft And Not bAbove And Not bRight And bBelow Then
            fTextHeight = ftmpY - fClipTop
        ElseIf bLeft And bAbove And Not bRight And Not bBelow Then
            fClipLeft = fUserX
            fClipTop = fUserY
            fTextWidth = ftmpRight - fClipLeft
            fTextHeight = ftmpBottom - fClipTop
        ElseIf bLeft And Not bAbove And Not bRight And bBelow Then
            fClipLeft = fUserX
            fTextWidth = ftmpRight - fClipLeft
            fTextHeight = ftmpY - fClipTop
        ElseIf Not bLeft And bAbove And bRight And Not bBelow Then
            fClipTop = fUserY
            fTextWidth = ftmpX - fClipLeft
            fTextHeight = ftmpBottom - fClipTop
        ElseIf Not bLeft And Not bAbove And bRight And bBelow Then
            fTextWidth = ftmpX - fClipLeft
            fTextHeight = ftmpY - fClipTop
        ElseIf Not bLeft And bAbove And bRight And bBelow Then
            fClipLeft = ftmpLeft
            fClipTop = fUserY
            fTextWidth = ftmpX - fClipLeft
            fTextHeight = ftmpY - fClipTop
        ElseIf bLeft And Not bAbove And bRight And bBelow Then
            fClipLeft = fUserX
            fTextWidth = ftmpX - fClipLeft
            fTextHeight = ftmpY - fClipTop
        ElseIf bLeft And bAbove And Not bRight And bBelow Then
            fClipLeft = fUserX
            fClipTop = fUserY
            fTextWidth = ftmpRight - fClipLeft
            fTextHeight = ftmpY - fClipTop
        ElseIf bLeft And bAbove And bRight And Not bBelow Then
            fClipLeft = fUserX
            fClipTop = fUserY
            fTextWidth = ftmpX - fClipLeft
            fTextHeight = ftmpBottom - fClipTop
        ElseIf Not bLeft And bAbove And Not bRight And bBelow Then
            fClipLeft = ftmpLeft
            fClipTop = fUserY
            fTextWidth = ftmpRight - fClipLeft
            fTextHeight = ftmpY - fClipTop
        ElseIf bLeft And Not bAbove And bRight And Not bBelow Then
            fClipLeft = fUserX
            fClipTop = ftmpTop
            fTextWidth = ftmpX - fClipLeft
            fTextHeight = ftmpBottom - fClipTop
        ElseIf bLeft And bAbove And bRight And bBelow Then
            fClipLeft = fUserX
            fClipTop = fUserY
            fTextWidth = ftmpX - fClipLeft
            fTextHeight = ftmpY - fClipTop
        End If

        ' Text inside the area, or any text with the TEXTURESIZE bits set, is drawn at its
        ' anchored position with its full size. Clipping is skipped in both cases.
        If Not bOutOfArea Or (nFormat And TEXTURESIZE) = TEXTURESIZE Then
            moPicture.Text(sText, tText.fX, tText.fY, fTextWidth, fTextHeight, vColor, gFont, nFormat)
        Else
            ' clip the text

            If fTextWidth >= 0 AndAlso fTextHeight >= 0 Then
                moPicture.Text(sText, fClipLeft, fClipTop, fTextWidth, fTextHeight, vColor, gFont, nFormat)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Forwards the coordinates unchanged, with no conversion or clipping.
    ''' </summary>
    Private Sub IOTPicture_Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer) Implements VTBase70.IOTPicture.Triangle
        moPicture.Triangle(fX1, fY1, fX2, fY2, fX3, fY3, lLineColor, lFillColor)
    End Sub

    ''' <summary>
    ''' Polygon coordinates are used as given, without conversion. The whole polygon is dropped if
    ''' any vertex falls left of or above the area, or within 7 units of its right or bottom edge.
    ''' </summary>
    Private Sub IOTPicture_Polygon(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal lNumPoints As Integer, ByVal lLineColor As Integer, ByVal lFillColor As Integer) Implements VTBase70.IOTPicture.Polygon

        Dim lScale As Integer
        Dim tArea As tScale
        Dim i As Integer

        If mlDrawScale <> enuChartArea.enuChartAreaZMin Then
            lScale = mlDrawScale
        Else
            lScale = mlGraphScale
        End If

        tArea = matScales(lScale).tDevScale
        MakeScreenScale(tArea)

        For i = 0 To lNumPoints - 1
            If afCoorX(i) < tArea.fOriginX Then
                Exit Sub
            ElseIf afCoorX(i) + 7 > tArea.fOriginX + tArea.fWidth Then
                Exit Sub
            ElseIf afCoorY(i) < tArea.fOriginY Then
                Exit Sub
            ElseIf afCoorY(i) + 7 > tArea.fOriginY + tArea.fHeight Then
                Exit Sub
            End If
        Next i

        moPicture.Polygon(afCoorX, afCoorY, lNumPoints, lLineColor, lFillColor)

    End Sub

    ''' <summary>
    ''' Forwards to moPicture unchanged. The caller supplies the clip rectangle.
    ''' </summary>
    Private Sub IOTPicture_ClipText(ByVal fX As Single, ByVal fY As Single, ByVal lOptions As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Integer, ByRef oFont As Object) Implements VTBase70.IOTPicture.ClipText
        moPicture.ClipText(fX, fY, lOptions, fLeft, fRight, fTop, fBottom, sText, lColor, oFont)
    End Sub

    ''' <summary>
    ''' Draws a signal marker only when its 7-unit box fits inside the area and the original X lies
    ''' within the visible date range. Otherwise the marker is silently skipped.
    ''' </summary>
    Private Sub IOTPicture_DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single) Implements VTBase70.IOTPicture.DrawSignal
        Dim bOutOfArea As Boolean
        Dim fUserX As Single
        Dim fUserY As Single
        Dim eChartArea As enuChartArea
        Dim lScale As tScale

        If mlDrawScale <> enuChartArea.enuChartAreaZMin Then
            eChartArea = mlDrawScale
            ConvertCoordinates(mlDrawScale, True, fX, fY, fUserX, fUserY)
        Else
            eChartArea = mlGraphScale
            fUserX = fX
            fUserY = fY
        End If

        lScale = matScales(eChartArea).tDevScale
        MakeScreenScale(lScale)
        bOutOfArea = (fUserX < lScale.fOriginX) OrElse (fUserX + 7 > lScale.fOriginX + lScale.fWidth) OrElse _
         (fUserY < lScale.fOriginY) OrElse (fUserY + 7 > lScale.fOriginY + lScale.fHeight) OrElse (fX < mlTBOLeftDate) OrElse (fX > mlTBORightDate)

        If Not bOutOfArea Then moPicture.DrawSignal(nSignal, fUserX, fUserY)
    End Sub


    ''' <summary>
    ''' Draws a vertical marker at X = fX1 as two segments. Each segment runs from one edge of area
    ''' 1's device scale toward the converted Y values, with a one-pixel offset. fX2 is not used for
    ''' the position. Nothing is drawn unless both converted points lie within the price area.
    ''' </summary>
    Private Sub IOTPicture_VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements VTBase70.IOTPicture.VerticalMarker
        Dim fTop As Single
        Dim fBottom As Single
        Dim eChartArea As enuChartArea
        Dim tTop As CChart.tPoint
        Dim tBottom As CChart.tPoint

        fTop = matScales(1).tDevScale.fOriginY
        ' The bottom edge is one pixel past the device scale's height, so that the segment reaches
        ' the last row.
        fBottom = matScales(1).tDevScale.fOriginY + matScales(1).tDevScale.fHeight + mfOnePixelSizeY

        eChartArea = mlDrawScale

        ConvertCoordinates(eChartArea, True, fX1, fY1, tTop.fX, tTop.fY)
        ConvertCoordinates(eChartArea, True, fX1, fY2, tBottom.fX, tBottom.fY)

        If WithinArea(enuChartArea.enuChartAreaPrice, tTop.fX, fTop, False) = True And WithinArea(enuChartArea.enuChartAreaPrice, tBottom.fX, fBottom, False) = True Then
            If tTop.fY < fBottom Then tTop.fY = fBottom
            If tTop.fY > fTop Then tTop.fY = fTop
            If tBottom.fY < fBottom Then tBottom.fY = fBottom
            If tBottom.fY > fTop Then tBottom.fY = fTop

            ' Line widths above 1 use DrawLineWidth. Single-width lines use DrawClipLine. Both
            ' receive the area and mnLineStyle.
            If mnLineWidth > 1 Then

                DrawLineWidth(tTop.fX, fBottom, tTop.fX, tTop.fY - mfOnePixelSizeY, lColor, eChartArea, Me.mnLineStyle)
                DrawLineWidth(tBottom.fX, fTop, tBottom.fX, tBottom.fY + mfOnePixelSizeY, lColor, eChartArea, Me.mnLineStyle)
            Else

                DrawClipLine(tTop.fX, fBottom, tTop.fX, tTop.fY - mfOnePixelSizeY, lColor, eChartArea, Me.mnLineStyle)
                DrawClipLine(tBottom.fX, fTop, tBottom.fX, tBottom.fY + mfOnePixelSizeY, lColor, eChartArea, Me.mnLineStyle)
            End If
        End If
    End Sub


    ''' <summary>
    ''' The corners are converted in place into screen coordinates. The line style is set here and
    ''' not reset afterwards, so later calls inherit mnLineStyle.
    ''' </summary>
    Private Sub IOTPicture_Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lColor As Integer, ByVal lFillColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements VTBase70.IOTPicture.Ellipse

        lColor = lColor Or mlEXITCOLOR

        ConvertCoordinates(mlDrawScale, True, fLeft, fTop, fLeft, fTop)
        ConvertCoordinates(mlDrawScale, True, fRight, fBottom, fRight, fBottom)

        moPicture.LineStyle = mnLineStyle

        moPicture.Ellipse(fLeft, fTop, fRight, fBottom, lColor, lFillColor, fXOnePixelInUserScale, fYOnePixelInUserScale, nCount)

    End Sub

    ''' <summary>
    ''' Draws an arc given in user coordinates. It converts the bounding corners, adjusts the angles
    ''' when the Y axis flips, and hands the arc to ClipArc before drawing.
    ''' </summary>
    Private Sub IOTPicture_Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements VTBase70.IOTPicture.Arc
        Dim bZeroDegreeAngle As Boolean
        Dim bMaxAngle As Boolean
        Dim lWidthCount As Integer
        Dim fX1 As Single
        Dim fX2 As Single
        Dim fY1 As Single
        Dim fY2 As Single

        lWidthCount = 2

        lColor = lColor Or mlEXITCOLOR

        ConvertCoordinates(mlDrawScale, True, fLeft, fTop, fX1, fY1)
        ConvertCoordinates(mlDrawScale, True, fRight, fBottom, fX2, fY2)

        ' If converting reverses the vertical order of the corners, the arc is mirrored by taking
        ' the angles from 2π. For example, a start of 0.5 becomes about 5.783, and a sweep of π/2
        ' becomes 3π/2. A start of 0 is left as it is.
        If (fTop > fBottom) <> (fY1 > fY2) Then
            If fStartAngle > 0 Then fStartAngle = CSng(6.283185307179586 - fStartAngle)
            fSweepAngle = CSng(6.283185307179586 - fSweepAngle)
        End If

        moPicture.LineStyle = mnLineStyle

        If fStartAngle = 0 Then bZeroDegreeAngle = True

        ' A difference between sweep and start that is within 0.001 of 2π marks a full circle for
        ' ClipArc.
        If Math.Abs((fSweepAngle - fStartAngle) - 6.283185307179586) < 0.001 Then bMaxAngle = True

        ' ClipArc decides, from the area and the angle flags, whether any part of the arc is
        ' drawn. False ends the call without drawing.
        If Not ClipArc(fSweepAngle, fStartAngle, fX1, fY1, fX2, fY2, mlDrawScale, bZeroDegreeAngle, bMaxAngle, lColor) Then Exit Sub

        ' Draw the wide arc.
        DrawArcWithLineWidth(fX1, fY1, fX2, fY2, fStartAngle, fSweepAngle, lColor, fXOnePixelInUserScale, fYOnePixelInUserScale, nCount)
    End Sub

    Private Sub DrawArcWithLineWidth(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)


    End Sub

    ''' <summary>
    ''' Returns the texture ID that moPicture assigns. This ID is the lTextureID later passed to
    ''' Texture.
    ''' </summary>
    Private Function IOTPicture_LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Integer) As Integer Implements VTBase70.IOTPicture.LoadTexture

        IOTPicture_LoadTexture = Me.moPicture.LoadTexture(sPath, nBitmapPixelSize, lTransparentColor)

    End Function

    Private Sub IOTPicture_Texture(ByVal lTextureID As Integer, ByVal lColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements VTBase70.IOTPicture.Texture
        'Convert the texture rectangle to screen coordinates,
        'clip it to its chart area
        'and draw the clipped texture.

        Dim bOutOfArea As Boolean
        Dim fWidthUser As Single
        Dim fUserX As Single
        Dim fHeightUser As Single
        Dim fUserY As Single
        Dim eChartArea As CChart.enuChartArea
        Dim tAreaScreen As tScale

        ' In a draw scale, both corners are converted and the screen size is taken as their
        ' difference. This can be negative if the scale's Y runs downward.
        If mlDrawScale <> CChart.enuChartArea.enuChartAreaZMin Then

            eChartArea = mlDrawScale
            ConvertCoordinates(mlDrawScale, True, fX, fY, fUserX, fUserY)
            ConvertCoordinates(mlDrawScale, True, fX + fWidth, fY + fHeight, fWidthUser, fHeightUser)
            fWidthUser = fWidthUser - fUserX
            fHeightUser = fHeightUser - fUserY

        Else

            eChartArea = mlGraphScale
            fUserX = fX
            fUserY = fY
            fWidthUser = fWidth
            fHeightUser = fHeight

        End If

        'If the draw area is 0 then don't draw this texture
        If (fWidthUser = 0) Or (fHeightUser = 0) Then Exit Sub

        tAreaScreen = matScales(eChartArea).tDevScale
        MakeScreenScale(tAreaScreen)

        'Check whether the texture lies outside the area
        bOutOfArea = ((fUserX + fWidthUser < tAreaScreen.fOriginX) Or (fUserY + fHeightUser < tAreaScreen.fOriginY) Or _
         (tAreaScreen.fOriginX + tAreaScreen.fWidth - fUserX <= 0) Or _
         (tAreaScreen.fOriginY + tAreaScreen.fHeight - fUserY <= 0))

        If bOutOfArea Then Exit Sub

        'clip texture

        If (fUserX < tAreaScreen.fOriginX) Then

            ' /*x1 causes clip*/
            fTU1 = fTU1 + ((fTU2 - fTU1) * (tAreaScreen.fOriginX - fUserX) / fWidthUser)
            fWidthUser = fWidthUser - (tAreaScreen.fOriginX - fUserX)
            fUserX = tAreaScreen.fOriginX

        End If

        If (fUserY < tAreaScreen.fOriginY) Then

            ' /*y1 causes clip*/
            fTV1 = fTV1 + ((fTV2 - fTV1) * (tAreaScreen.fOriginY - fUserY) / fHeightUser)
            fHeightUser = fHeightUser - (tAreaScreen.fOriginY - fUserY)
            fUserY = tAreaScreen.fOriginY

        End If

        ' This uses the left-clipped X, width and TU1, so the left clip must run first. For
        ' example, after the clip above, an area ending at 110 gives TU2 = 0.5 + 0.5 × 10/20 =
        ' 0.75 and a width of 10.
        If (fUserX + fWidthUser > tAreaScreen.fOriginX + tAreaScreen.fWidth) Then

            ' /*x2 causes clip*/
            fTU2 = fTU1 + ((fTU2 - fTU1) * (tAreaScreen.fOriginX + tAreaScreen.fWidth - fUserX) / fWidthUser)
            fWidthUser = tAreaScreen.fOriginX + tAreaScreen.fWidth - fUserX

        End If

        If (fUserY + fHeightUser > tAreaScreen.fOriginY + tAreaScreen.fHeight) Then

            ' /*y2 causes clip*/
            fTV2 = fTV1 + ((fTV2 - fTV1) * ((tAreaScreen.fOriginY + tAreaScreen.fHeight) - fUserY) / fHeightUser)
            fHeightUser = tAreaScreen.fOriginY + tAreaScreen.fHeight - fUserY

        End If

        'draw the texture with the clipped coordinates

        moPicture.Texture(lTextureID, lColor, fTU1, fTV1, fTU2, fTV2, fOffsetX, fOffsetY, fUserX, fUserY, fWidthUser, fHeightUser)

    End Sub

    ''' <summary>
    ''' Measures the text with moPicture's current font. TextHeightEx takes an explicit font.
    ''' </summary>
    Private Function IOTPicture_TextHeight(ByVal sText As String) As Single Implements VTBase70.IOTPicture.TextHeight
        Return moPicture.TextHeight(sText)
    End Function

    Private Function IOTPicture_TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single Implements VTBase70.IOTPicture.TextHeightEx
        Return moPicture.TextHeightEx(sText, oFont)
    End Function

    Private Function IOTPicture_TextWidth(ByVal sText As String) As Single Implements VTBase70.IOTPicture.TextWidth
        Return moPicture.TextWidth(sText)
    End Function

    Private Function IOTPicture_TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single Implements VTBase70.IOTPicture.TextWidthEx
        Return moPicture.TextWidthEx(sText, oFont)
    End Function

    Private Function IOTPicture_GetGraphFont() As Object Implements VTBase70.IOTPicture.GetGraphFont
        Return moGraphFont
    End Function

    ''' <summary>
    ''' The object must be a stdole.Font. CType raises an error for any other type.
    ''' </summary>
    Private Sub IOTPicture_SetGraphFont(ByVal oFont As Object) Implements VTBase70.IOTPicture.SetGraphFont
        moGraphFont = CType(oFont, stdole.Font)
    End Sub

    ''' <summary>
    ''' Converts a screen X into a user X for the given scale. FLT_CEIL and FLT_FLOOR are returned
    ''' as 0, the default Single, without conversion. Scale 63 goes through
    ''' moPicture.ScaleScreenCoordinates instead of ConvertCoordinates.
    ''' </summary>
    Private Function IOTPicture_XDevToUser(ByVal fDevX As Single, ByVal lScale As Integer) As Single Implements VTBase70.IOTPicture.XDevToUser

        Dim fX As Single
        Dim fY As Single

        If (fDevX = FLT_CEIL Or fDevX = FLT_FLOOR) Then Exit Function

        If lScale = 63 Then
            moPicture.ScaleScreenCoordinates(False, fDevX, 0, fX, fY)
        Else
            ConvertCoordinates(lScale, False, fDevX, 0, fX, fY)
        End If

        IOTPicture_XDevToUser = fX
    End Function

    ''' <summary>
    ''' The reverse of XDevToUser, with the same sentinel check and the same handling of scale 63.
    ''' Only the X result is returned.
    ''' </summary>
    Private Function IOTPicture_XUserToDev(ByVal fUserX As Single, ByVal lScale As Integer) As Single Implements VTBase70.IOTPicture.XUserToDev


        Dim fX As Single
        Dim fY As Single

        If (fUserX = FLT_CEIL Or fUserX = FLT_FLOOR) Then Exit Function

        If lScale = 63 Then
            moPicture.ScaleScreenCoordinates(True, fUserX, 0, fX, fY)
        Else
            ConvertCoordinates(lScale, True, fUserX, 0, fX, fY)
        End If

        IOTPicture_XUserToDev = fX

    End Function

    ''' <summary>
    ''' Converts a screen Y to a user Y. Sentinel inputs return 0, and scale 63 uses moPicture's
    ''' screen scaling.
    ''' </summary>
    Private Function IOTPicture_YDevToUser(ByVal fDevY As Single, ByVal lScale As Integer) As Single Implements VTBase70.IOTPicture.YDevToUser
        Dim fX As Single
        Dim fY As Single

        If (fDevY = FLT_CEIL Or fDevY = FLT_FLOOR) Then Exit Function

        If lScale = 63 Then
            moPicture.ScaleScreenCoordinates(False, 0, fDevY, fX, fY)
        Else
            ConvertCoordinates(lScale, False, 0, fDevY, fX, fY)
        End If

        IOTPicture_YDevToUser = fY
    End Function

    ''' <summary>
    ''' Converts a user Y to a screen Y. Sentinel inputs return 0, and scale 63 uses moPicture's
    ''' screen scaling.
    ''' </summary>
    Private Function IOTPicture_YUserToDev(ByVal fUserY As Single, ByVal lScale As Integer) As Single Implements VTBase70.IOTPicture.YUserToDev

        Dim fX As Single
        Dim fY As Single

        If (fUserY = FLT_CEIL Or fUserY = FLT_FLOOR) Then Exit Function

        If lScale = 63 Then
            moPicture.ScaleScreenCoordinates(True, 0, fUserY, fX, fY)
        Else
            ConvertCoordinates(lScale, True, 0, fUserY, fX, fY)
        End If

        IOTPicture_YUserToDev = fY
    End Function

    ''' <summary>
    ''' Converts a screen point to user coordinates and returns True in both branches. PriceMagnet
    ''' is not read.
    ''' </summary>
    Private Function IOTPicture_PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal PriceMagnet As Boolean, ByVal lScale As Integer) As Boolean Implements VTBase70.IOTPicture.PointDevToUser

        If lScale = 63 Then
            moPicture.ScaleScreenCoordinates(False, fDevX, fDevY, fUserX, fUserY)
        Else
            ConvertCoordinates(lScale, False, fDevX, fDevY, fUserX, fUserY)
        End If

        IOTPicture_PointDevToUser = True

    End Function

    ''' <summary>
    ''' Converts a user point to screen coordinates and returns True in both branches. bPriceMagnet
    ''' is not read.
    ''' </summary>
    Private Function IOTPicture_PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal lScale As Integer) As Boolean Implements VTBase70.IOTPicture.PointUserToDev
        If lScale = 63 Then
            moPicture.ScaleScreenCoordinates(True, fUserX, fUserY, fDevX, fDevY)
        Else
            ConvertCoordinates(lScale, True, fUserX, fUserY, fDevX, fDevY)
        End If

        IOTPicture_PointUserToDev = True
    End Function

    Private Sub IOTPicture_ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single) Implements VTBase70.IOTPicture.ScaleScreenCoordinates
        moPicture.ScaleScreenCoordinates(bConvertToMonitorCoordinates, fX, fY, fXAdjusted, fYAdjusted)
    End Sub

    ''' <summary>
    ''' Checks a point against the area's user scale, with both bounds inclusive. A point outside
    ''' the X range returns False.
    ''' </summary>
    Private Function IOTPicture_PointVisible(ByVal fUserX As Single, ByVal fUserY As Single, ByVal lScale As Integer) As Boolean Implements VTBase70.IOTPicture.PointVisible

        Dim lScale1 As Integer
        Dim bVisible As Boolean

        lScale1 = lScale

        'Check whether given point is visible in the user scale of the given area.
        If fUserX < matScales(lScale1).tUserScale.fOriginX Or fUserX > matScales(lScale1).tUserScale.fOriginX + matScales(lScale1).tUserScale.fWidth Then
            Exit Function
        ElseIf matScales(lScale1).tUserScale.fHeight > 0 Then
            If Not (fUserY < matScales(lScale1).tUserScale.fOriginY Or fUserY > matScales(lScale1).tUserScale.fOriginY + matScales(lScale1).tUserScale.fHeight) Then
                bVisible = True
            End If
        ElseIf fUserY <= matScales(lScale1).tUserScale.fOriginY And fUserY >= matScales(lScale1).tUserScale.fOriginY + matScales(lScale1).tUserScale.fHeight Then
            bVisible = True
        End If

        IOTPicture_PointVisible = bVisible

    End Function


#End Region

#Region " IOTGraphManager support "

    ''' <summary>
    ''' Reads the stored blob under the graph type's numeric key in the default-graph-settings INI
    ''' section. It returns True only when a blob was found.
    ''' </summary>
    Private Function IOTPicture_GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef vSettings As Object) As Boolean Implements VTBase70.IOTPicture.GetDefaultSettings
        vSettings = goGlobals.goIniVB6.LoadBlob(INI_SECT_DEF_GRAPH_SETTINGS, CStr(CInt(nGraphType)), Nothing)
        IOTPicture_GetDefaultSettings = vSettings IsNot Nothing
    End Function

    ''' <summary>
    ''' vSettings must be a Byte array, or CType raises an error. The blob replaces the stored
    ''' settings for that graph type, and the result is always True.
    ''' </summary>
    Private Function IOTPicture_SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef vSettings As Object) As Boolean Implements VTBase70.IOTPicture.SetDefaultSettings
        Dim abSettings() As Byte
        abSettings = CType(vSettings, Byte())
        goGlobals.goIniVB6.SaveBlob(INI_SECT_DEF_GRAPH_SETTINGS, CStr(CInt(nGraphType)), abSettings)
        IOTPicture_SetDefaultSettings = True
    End Function

    ''' <summary>
    ''' Changes from graphs not in mcolGraphs, and any change while the application is exiting
    ''' (gbExit), are ignored.
    ''' </summary>
    Private Sub IOTPicture_GraphChange(ByRef oGraph As VTBase70.IOTGraph) Implements VTBase70.IOTPicture.GraphChange
        If mcolGraphs.Contains(oGraph) = False Or goGlobals.gbExit Then Exit Sub
        GraphChanged(oGraph)
    End Sub

    ''' <summary>
    ''' The current graph is deactivated before the new one is activated, so that only one graph is
    ''' active at a time.
    ''' </summary>
    Private Sub IOTPicture_GraphSelChange(ByRef oGraph As VTBase70.IOTGraph) Implements VTBase70.IOTPicture.GraphSelChange
        GraphDeActivate()
        GraphActivate(oGraph)
    End Sub
#End Region

    ''' <summary>
    ''' The steps run in order: mark the chart dirty, redraw the graphs, draw the graph buffer, let
    ''' the broker manager draw its buffers for this chart ID (when it exists), and then refresh
    ''' moPicture to show the result.
    ''' </summary>
    Private Sub IOTPicture_Refresh() Implements VTBase70.IOTPicture.Refresh
        SetDirty("IOTPicture_Refresh")
        DrawGraphs()
        moPicture.DrawBuffer(mlGraphBuffer)
        If Not goBrokerManager Is Nothing Then goBrokerManager.DrawBuffers(msChartID)
        moPicture.Refresh()
    End Sub

End Class
