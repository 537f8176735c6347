Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' Plots per iteration the curves of two sets (in the GA run window the long pass, then the short
''' pass): each set's first values on the left axis (the rules found), dashed, and its second values
''' on the right axis (the average fitness), solid; set 1 in blue, set 2 in red. A form places it
''' where a hidden label marks its place (SetControlSize), hands it the curves with Initialize and
''' redraws it with Refresh.
''' </summary>
Public Class ctlCurvePlot
    Inherits ctlBase

    ''' <summary>
    ''' Pixel gap kept between the control border and what is drawn.
    ''' </summary>
    Private Const OFFSET As Integer = 5
    ''' <summary>
    ''' Pixels kept left and right of the plot for the values of the two Y axes.
    ''' </summary>
    Private Const VERTICALSCALEWIDTH As Integer = 40
    ''' <summary>
    ''' Length of the sample line drawn beside a Y axis's title.
    ''' </summary>
    Private Const SAMPLELENGTH As Integer = 16

    Private msTitle As String
    Private msYTitle As String
    Private msXTitle As String
    Private mnFirstPoint As Integer
    Private mbLogScale As Boolean
    Private mafX() As Single
    Private mbShowPoints As Boolean
    ''' <summary>
    ''' Per set (0 and 1): the last entry drawn, the left-axis values and the right-axis values.
    ''' </summary>
    Private manLastPoint(1) As Integer
    Private mafY(1)() As Single
    Private mafY2(1)() As Single
    Private Shared ReadOnly maoSetColor() As Color = {Color.Blue, Color.Red}

    Public Sub New()
        BackColor = Color.White
        DoubleBuffered = True
        ' The scales follow the size, so a resize draws everything again.
        ResizeRedraw = True
    End Sub

    ''' <summary>
    ''' Takes lbl's place: lbl's container, location, size, anchoring and tab order. A form's
    ''' designer holds a hidden label where this control belongs.
    ''' </summary>
    Public Sub SetControlSize(ByVal lbl As Label)
        Dim sNativeInfo As String = String.Empty

        Try
            lbl.Parent.Controls.Add(Me)
            Bounds = lbl.Bounds
            Anchor = lbl.Anchor
            TabIndex = lbl.TabIndex
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the control its curves; it redraws when next painted. sTitle names the right axis's
    ''' curves (the fitness), sYTitle the left axis's (the rules found), sXTitle the X axis (the
    ''' iterations). Set 1 draws entries nFirstPoint to nLastPoint1 of afYSet1 (left) and afY2Set1
    ''' (right); set 2 entries nFirstPoint to nLastPoint2 of afYSet2 and afY2Set2. An array that is
    ''' Nothing draws no curve, and an entry past an array's end is not drawn. afX holds the X value
    ''' of each entry (Nothing: the entry's number). bLogScale spaces the Y axes by logarithm where
    ''' both ends of the axis are positive; bShowPoints marks each point.
    ''' </summary>
    Public Sub Initialize(ByVal sTitle As String, ByVal sYTitle As String, ByVal sXTitle As String, _
                          ByVal nFirstPoint As Integer, ByVal bLogScale As Boolean, _
                          ByVal nLastPoint1 As Integer, ByVal afX() As Single, ByVal afYSet1() As Single, ByVal afY2Set1() As Single, _
                          ByVal nLastPoint2 As Integer, ByVal afYSet2() As Single, ByVal afY2Set2() As Single, _
                          ByVal bShowPoints As Boolean)
        msTitle = sTitle
        msYTitle = sYTitle
        msXTitle = sXTitle
        mnFirstPoint = nFirstPoint
        mbLogScale = bLogScale
        mafX = afX
        mbShowPoints = bShowPoints
        manLastPoint(0) = nLastPoint1
        manLastPoint(1) = nLastPoint2
        mafY(0) = afYSet1
        mafY(1) = afYSet2
        mafY2(0) = afY2Set1
        mafY2(1) = afY2Set2
        Invalidate()
    End Sub

    ''' <summary>
    ''' The X value of entry i: afX's, or the entry's number.
    ''' </summary>
    Private Function XValue(ByVal i As Integer) As Single
        If mafX Is Nothing OrElse i > mafX.Length - 1 Then
            XValue = i
        Else
            XValue = mafX(i)
        End If
    End Function

    ''' <summary>
    ''' The last entry of afValues that set nSet draws: its last point, or the array's end.
    ''' </summary>
    Private Function LastEntry(ByVal nSet As Integer, ByVal afValues() As Single) As Integer
        LastEntry = Math.Min(manLastPoint(nSet), afValues.Length - 1)
    End Function

    ''' <summary>
    ''' The user scale of one Y axis over both sets' aafValues (X from the first entry to the
    ''' last): its origin at the top value and a negative height, so greater values plot higher.
    ''' The axis takes in zero, but for a log scale, which starts at the least value. An axis
    ''' without height is given 1.
    ''' </summary>
    Private Function UserScale(ByVal aafValues()() As Single) As tScale
        Dim fMin As Single
        Dim fMax As Single
        Dim fMaxX As Single = mnFirstPoint
        Dim bFirst As Boolean = True
        Dim nSet As Integer
        Dim i As Integer

        For nSet = 0 To 1
            If Not aafValues(nSet) Is Nothing Then
                For i = mnFirstPoint To LastEntry(nSet, aafValues(nSet))
                    If bFirst And mbLogScale Then
                        fMin = aafValues(nSet)(i)
                        fMax = fMin
                        bFirst = False
                    End If
                    fMin = Math.Min(fMin, aafValues(nSet)(i))
                    fMax = Math.Max(fMax, aafValues(nSet)(i))
                Next i
            End If
            fMaxX = Math.Max(fMaxX, XValue(manLastPoint(nSet)))
        Next nSet
        If fMax = fMin Then fMax = fMin + 1

        UserScale.fOriginX = XValue(mnFirstPoint)
        UserScale.fWidth = fMaxX - UserScale.fOriginX
        UserScale.fOriginY = fMax
        UserScale.fHeight = fMin - fMax
    End Function

    ''' <summary>
    ''' Draws set nSet's afValues in tDevScale's pixels as a line with oPen, each point marked
    ''' where mbShowPoints is set. Fewer than two entries make no line.
    ''' </summary>
    Private Sub DrawCurve(ByVal oGraphics As Graphics, ByVal oPen As Pen, ByVal nSet As Integer, ByVal afValues() As Single, ByVal tUserScale As tScale, ByVal tDevScale As tScale)
        Dim atPoints() As PointF
        Dim oBrush As SolidBrush
        Dim i As Integer

        If afValues Is Nothing Then Exit Sub
        If LastEntry(nSet, afValues) - mnFirstPoint < 1 Then Exit Sub

        oBrush = New SolidBrush(oPen.Color)

        ReDim atPoints(LastEntry(nSet, afValues) - mnFirstPoint)
        For i = 0 To atPoints.Length - 1
            CUtility.ScaleCoordinates(tUserScale, mbLogScale, tDevScale, False, XValue(mnFirstPoint + i), afValues(mnFirstPoint + i), atPoints(i).X, atPoints(i).Y)
            If mbShowPoints Then oGraphics.FillRectangle(oBrush, atPoints(i).X - 2, atPoints(i).Y - 2, 4, 4)
        Next i
        oBrush.Dispose()
        oGraphics.DrawLines(oPen, atPoints)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim sNativeInfo As String = String.Empty
        Dim tDevScale As tScale
        Dim tYScale As tScale
        Dim tY2Scale As tScale
        Dim fLineY As Single
        Dim fBottom As Single
        Dim fX As Single
        Dim nSet As Integer
        Dim oPen As Pen
        Dim oBrush As Brush
        Dim sLabel As String

        Try
            MyBase.OnPaint(e)

            ' The plot's pixels from its top left corner, leaving a row for the titles above it
            ' and one for the X values and title below it.
            tDevScale.fOriginX = OFFSET + VERTICALSCALEWIDTH
            tDevScale.fOriginY = OFFSET + Font.Height + 2
            tDevScale.fWidth = ClientSize.Width - 2 * (OFFSET + VERTICALSCALEWIDTH)
            tDevScale.fHeight = ClientSize.Height - tDevScale.fOriginY - OFFSET - Font.Height - 2
            If tDevScale.fWidth < 1 Or tDevScale.fHeight < 1 Then Exit Sub
            tYScale = UserScale(mafY)
            tY2Scale = UserScale(mafY2)

            e.Graphics.DrawRectangle(Pens.Gray, tDevScale.fOriginX, tDevScale.fOriginY, tDevScale.fWidth, tDevScale.fHeight)

            ' Titles: the left axis's over it with a dashed sample, the right axis's over it with a
            ' solid one, the sets' names between them in their colours.
            fLineY = OFFSET + Font.Height / 2
            oPen = New Pen(Color.Black)
            oPen.DashStyle = DashStyle.Dash
            e.Graphics.DrawLine(oPen, OFFSET, fLineY, OFFSET + SAMPLELENGTH, fLineY)
            oPen.Dispose()
            e.Graphics.DrawString(msYTitle, Font, Brushes.Black, OFFSET + SAMPLELENGTH + 2, OFFSET)
            fX = ClientSize.Width - OFFSET - SAMPLELENGTH
            e.Graphics.DrawLine(Pens.Black, fX, fLineY, fX + SAMPLELENGTH, fLineY)
            fX = fX - 2 - e.Graphics.MeasureString(msTitle, Font).Width
            e.Graphics.DrawString(msTitle, Font, Brushes.Black, fX, OFFSET)
            fX = ClientSize.Width / 2
            For nSet = 0 To 1
                If Not (mafY(nSet) Is Nothing And mafY2(nSet) Is Nothing) Then
                    sLabel = TL(IIf(nSet = 0, "Long", "Short"))
                    oBrush = New SolidBrush(maoSetColor(nSet))
                    e.Graphics.DrawString(sLabel, Font, oBrush, fX - IIf(nSet = 0, e.Graphics.MeasureString(sLabel, Font).Width + 2, -2), OFFSET)
                    oBrush.Dispose()
                End If
            Next nSet

            ' Values at the axes' ends, and the X axis's title.
            fBottom = tDevScale.fOriginY + tDevScale.fHeight
            e.Graphics.DrawString(Format(tYScale.fOriginY, "0.##"), Font, Brushes.Black, OFFSET, tDevScale.fOriginY)
            e.Graphics.DrawString(Format(tYScale.fOriginY + tYScale.fHeight, "0.##"), Font, Brushes.Black, OFFSET, fBottom - Font.Height)
            fX = tDevScale.fOriginX + tDevScale.fWidth + 2
            e.Graphics.DrawString(Format(tY2Scale.fOriginY, "0.##"), Font, Brushes.Black, fX, tDevScale.fOriginY)
            e.Graphics.DrawString(Format(tY2Scale.fOriginY + tY2Scale.fHeight, "0.##"), Font, Brushes.Black, fX, fBottom - Font.Height)
            e.Graphics.DrawString(Format(tYScale.fOriginX, "0.##"), Font, Brushes.Black, tDevScale.fOriginX, fBottom + 2)
            sLabel = Format(tYScale.fOriginX + tYScale.fWidth, "0.##")
            e.Graphics.DrawString(sLabel, Font, Brushes.Black, tDevScale.fOriginX + tDevScale.fWidth - e.Graphics.MeasureString(sLabel, Font).Width, fBottom + 2)
            e.Graphics.DrawString(msXTitle, Font, Brushes.Black, tDevScale.fOriginX + (tDevScale.fWidth - e.Graphics.MeasureString(msXTitle, Font).Width) / 2, fBottom + 2)

            For nSet = 0 To 1
                oPen = New Pen(maoSetColor(nSet))
                DrawCurve(e.Graphics, oPen, nSet, mafY2(nSet), tY2Scale, tDevScale)
                oPen.DashStyle = DashStyle.Dash
                DrawCurve(e.Graphics, oPen, nSet, mafY(nSet), tYScale, tDevScale)
                oPen.Dispose()
            Next nSet
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
