' A stand-in for the Direct3D drawing device (IOTPicture) of the host renderer, which is not
' rebuilt. It draws with System.Drawing so a chart can be looked at: into a bitmap the size of the
' Windows Forms control it is given, which it paints on the control's Paint. Coordinates are the
' control's pixels (OnePixelSizeX/Y are 1): the chart converts its own scales before it calls.
' Colours are Integers laid out &HAABBGGRR, an OLE colour with the alpha in the high byte (callers
' OR in &HFF000000 for opaque); fonts are System.Drawing.Font. Buffers are bitmaps; textures are
' blank.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports VTBase70

Public Class CPicture
    Implements IOTPicture, IDisposable

    ''' <summary>
    ''' Flags of Line: a box outline (B) and a filled box (BF); without either it draws a line.
    ''' </summary>
    Private Const mnLINE_BOX As Short = 16
    Private Const mnLINE_FILLED_BOX As Short = 32
    ''' <summary>
    ''' Options of ClipText, as ExtTextOut takes them: fill the rectangle with BackColor, clip to it.
    ''' </summary>
    Private Const mnETO_OPAQUE As Integer = 2
    Private Const mnETO_CLIPPED As Integer = 4
    Private Const mfSIGNAL_SIZE As Single = 7
    Private Const mnSIGNALS_LONG As enuSignals = enuSignals.enuSignalsLong Or enuSignals.enuSignalsReinforcingLong Or enuSignals.enuSignalsTradingLong Or enuSignals.enuSignalsPendingLong Or enuSignals.enuSignalsCounterTrendLong Or enuSignals.enuSignalsLatchLong Or enuSignals.enuSignalsTrendLong
    Private Const mnSIGNALS_SHORT As enuSignals = enuSignals.enuSignalsShort Or enuSignals.enuSignalsReinforcingShort Or enuSignals.enuSignalsTradingShort Or enuSignals.enuSignalsPendingShort Or enuSignals.enuSignalsCounterTrendShort Or enuSignals.enuSignalsLatchShort Or enuSignals.enuSignalsTrendShort
    Private Const mnSIGNALS_EXIT As enuSignals = enuSignals.enuSignalsExit Or enuSignals.enuSignalsPendingExit

    ''' <summary>
    ''' A buffer: a transparent bitmap the size of the control.
    ''' </summary>
    Private Class CBuffer
        Public oBitmap As Bitmap
        Public oGraphics As Graphics
    End Class

    Private moControl As Control
    ''' <summary>
    ''' The picture the control shows. It keeps what is drawn on it until it is drawn over, as a
    ''' picture box with AutoRedraw does; a new size starts it blank in BackColor.
    ''' </summary>
    Private moFrame As Bitmap
    Private moFrameGraphics As Graphics
    Private ReadOnly mcolBuffers As New Dictionary(Of Integer, CBuffer)
    Private mlLastBuffer As Integer
    Private mlTargetBuffer As Integer
    Private mbBufferDrawing As Boolean = True
    Private mlLastTexture As Integer
    ''' <summary>
    ''' The scales; a scale's handle is its index.
    ''' </summary>
    Private ReadOnly mcolScales As New List(Of TypeUserScale)
    Private ReadOnly mcolPlotAreas As New HashSet(Of enuPCDChartZone)
    Private ReadOnly mcolCaptions As New Dictionary(Of enuPCDChartZone, String)
    Private ReadOnly mcolDefaultSettings As New Dictionary(Of enuGraphType, Object)
    Private ReadOnly mcolPalette As New Dictionary(Of enuPCDPalette, Integer)
    Private moGraphFont As Font
    Private mtClip As RectangleF
    Private mbUseClip As Boolean
    Private mnLineStyle As enuLineStyle = enuLineStyle.enuLineStyleSolid
    Private mnLineWidth As Short = 1
    Private mlBackColor As Integer
    Private mlForeColor As Integer = &HFF000000
    Private mlFillColor As Integer
    Private mnFillStyle As enuFillStyle = enuFillStyle.enuFillStyleTransparent
    Private mnDrawMode As enuPCDDrawMode = enuPCDDrawMode.enuDrawCopyPen
    Private mnPriceScalePosition As enuPriceScalePosition
    Private mfCurrentX As Single
    Private mfCurrentY As Single
    Private mnTextAlign As Integer
    Private mlHDC As Integer
    Private mnDrawScale As Integer
    Private mnMousePointer As Integer
    Private mbPriceMagnet As Boolean

    ''' <summary>
    ''' Draws into oControl: the picture follows the control's client size (a new size starts it
    ''' blank, and the chart draws it again), the control's Paint shows it, and Refresh invalidates
    ''' the control. The graph font and the back colour start as the control's.
    ''' </summary>
    Public Sub New(ByVal oControl As Control)
        moControl = oControl
        moGraphFont = oControl.Font
        mlBackColor = FromColor(oControl.BackColor)
        FitToControl()
        AddHandler moControl.Paint, AddressOf Control_Paint
        AddHandler moControl.Resize, AddressOf Control_Resize
    End Sub

    Private Sub Control_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim sNativeInfo As String = String.Empty
        Try
            FitToControl()
            e.Graphics.DrawImageUnscaled(moFrame, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub Control_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Dim sNativeInfo As String = String.Empty
        Try
            FitToControl()
            moControl.Invalidate()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the picture and every buffer the control's client size, blank, when it changed.
    ''' </summary>
    Private Sub FitToControl()
        Dim tSize As New Size(Math.Max(1, moControl.ClientSize.Width), Math.Max(1, moControl.ClientSize.Height))
        If moFrame IsNot Nothing AndAlso moFrame.Size = tSize Then Exit Sub
        NewBitmap(moFrame, moFrameGraphics, tSize)
        moFrameGraphics.Clear(ToColor(mlBackColor))
        For Each oBuffer As CBuffer In mcolBuffers.Values
            NewBitmap(oBuffer.oBitmap, oBuffer.oGraphics, tSize)
        Next
    End Sub

    Private Shared Sub NewBitmap(ByRef oBitmap As Bitmap, ByRef oGraphics As Graphics, ByVal tSize As Size)
        If oGraphics IsNot Nothing Then oGraphics.Dispose()
        If oBitmap IsNot Nothing Then oBitmap.Dispose()
        oBitmap = New Bitmap(tSize.Width, tSize.Height, PixelFormat.Format32bppPArgb)
        oGraphics = Graphics.FromImage(oBitmap)
        oGraphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
    End Sub

    ''' <summary>
    ''' Where drawing goes: the buffer last enabled while BufferDrawing is True, else the picture;
    ''' clipped to the Clip rectangle while UseClip is True.
    ''' </summary>
    Private Function Surface() As Graphics
        Dim oBuffer As CBuffer = Nothing
        Dim oGraphics As Graphics = moFrameGraphics
        FitToControl()
        If mbBufferDrawing AndAlso mcolBuffers.TryGetValue(mlTargetBuffer, oBuffer) Then oGraphics = oBuffer.oGraphics
        If mbUseClip Then oGraphics.SetClip(mtClip) Else oGraphics.ResetClip()
        Return oGraphics
    End Function

    Private Shared Function ToColor(ByVal lColor As Integer) As Color
        Return Color.FromArgb((lColor >> 24) And &HFF, lColor And &HFF, (lColor >> 8) And &HFF, (lColor >> 16) And &HFF)
    End Function

    Private Shared Function FromColor(ByVal oColor As Color) As Integer
        Return (CInt(oColor.A) << 24) Or (CInt(oColor.B) << 16) Or (CInt(oColor.G) << 8) Or oColor.R
    End Function

    ''' <summary>
    ''' A colour given as Object: a System.Drawing.Color as it is, Nothing as ForeColor, anything
    ''' else as an Integer colour.
    ''' </summary>
    Private Function ObjectColor(ByVal vColor As Object) As Color
        If vColor Is Nothing Then Return ToColor(mlForeColor)
        If TypeOf vColor Is Color Then Return DirectCast(vColor, Color)
        Return ToColor(Convert.ToInt32(vColor))
    End Function

    ''' <summary>
    ''' A font given as Object: a System.Drawing.Font, else the graph font.
    ''' </summary>
    Private Function ObjectFont(ByVal vFont As Object) As Font
        Dim oFont As Font = TryCast(vFont, Font)
        If oFont Is Nothing Then oFont = moGraphFont
        Return oFont
    End Function

    ''' <summary>
    ''' A pen of LineWidth and LineStyle.
    ''' </summary>
    Private Function NewPen(ByVal lColor As Integer) As Pen
        Dim oPen As New Pen(ToColor(lColor), CSng(Math.Max(1S, mnLineWidth)))
        Select Case mnLineStyle
            Case enuLineStyle.enuLineStyleDash : oPen.DashStyle = DashStyle.Dash
            Case enuLineStyle.enuLineStyleDot : oPen.DashStyle = DashStyle.Dot
            Case enuLineStyle.enuLineStyleDashDot : oPen.DashStyle = DashStyle.DashDot
            Case enuLineStyle.enuLineStyleDashDotDot : oPen.DashStyle = DashStyle.DashDotDot
        End Select
        Return oPen
    End Function

    Private Shared Function Box(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As RectangleF
        Return RectangleF.FromLTRB(Math.Min(fX1, fX2), Math.Min(fY1, fY2), Math.Max(fX1, fX2), Math.Max(fY1, fY2))
    End Function

    Private Shared Function ToPoints(ByVal afX() As Single, ByVal afY() As Single, ByVal lNumPoints As Integer) As PointF()
        Dim atPoints(lNumPoints - 1) As PointF
        For lPoint As Integer = 0 To lNumPoints - 1
            atPoints(lPoint) = New PointF(afX(lPoint), afY(lPoint))
        Next
        Return atPoints
    End Function

#Region " Drawing "

    Public Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.Line
        Dim oGraphics As Graphics = Surface()
        Dim tBox As RectangleF = Box(fX1, fY1, fX2, fY2)
        If (nFlags And mnLINE_FILLED_BOX) <> 0 Then
            Using oBrush As New SolidBrush(ToColor(lColor))
                oGraphics.FillRectangle(oBrush, tBox)
            End Using
        Else
            Using oPen As Pen = NewPen(lColor)
                If (nFlags And mnLINE_BOX) <> 0 Then
                    oGraphics.DrawRectangle(oPen, tBox.X, tBox.Y, tBox.Width, tBox.Height)
                Else
                    oGraphics.DrawLine(oPen, fX1, fY1, fX2, fY2)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The margin is the chart's: to the device this is Line.
    ''' </summary>
    Public Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.LineIntoMargin
        Line(nFlags, fX1, fY1, fX2, fY2, lColor)
    End Sub

    Public Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.VerticalMarker
        Line(nFlags, fX1, fY1, fX2, fY2, lColor)
    End Sub

    Public Sub PolyLine(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer) Implements IOTPicture.PolyLine
        If lNumPoints < 2 Then Exit Sub
        Using oPen As Pen = NewPen(lColor)
            Surface().DrawLines(oPen, ToPoints(afArrXCoord, afArrYCoord, lNumPoints))
        End Using
    End Sub

    Public Sub PolyLineIntoMargin(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer) Implements IOTPicture.PolyLineIntoMargin
        PolyLine(afArrXCoord, afArrYCoord, lNumPoints, lColor)
    End Sub

    ''' <summary>
    ''' Each segment takes the colour of its first point, as flat shading does.
    ''' </summary>
    Public Sub PolyLineWithColors(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByRef anArrColors() As Integer) Implements IOTPicture.PolyLineWithColors
        Dim oGraphics As Graphics = Surface()
        Using oPen As Pen = NewPen(0)
            For lPoint As Integer = 0 To lNumPoints - 2
                oPen.Color = ToColor(anArrColors(lPoint))
                oGraphics.DrawLine(oPen, afArrXCoord(lPoint), afYCoord(lPoint), afArrXCoord(lPoint + 1), afYCoord(lPoint + 1))
            Next
        End Using
    End Sub

    Public Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer) Implements IOTPicture.Triangle
        Polygon(New Single() {fX1, fX2, fX3}, New Single() {fY1, fY2, fY3}, 3, lLineColor, lFillColor)
    End Sub

    ''' <summary>
    ''' Filled in lFillColor, then outlined in lLineColor; a colour with alpha 0 draws nothing.
    ''' </summary>
    Public Sub Polygon(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByVal lLineColor As Integer, ByVal lFillColor As Integer) Implements IOTPicture.Polygon
        If lNumPoints < 3 Then Exit Sub
        Dim atPoints() As PointF = ToPoints(afArrXCoord, afYCoord, lNumPoints)
        Dim oGraphics As Graphics = Surface()
        Using oBrush As New SolidBrush(ToColor(lFillColor)), oPen As Pen = NewPen(lLineColor)
            oGraphics.FillPolygon(oBrush, atPoints)
            oGraphics.DrawPolygon(oPen, atPoints)
        End Using
    End Sub

    ''' <summary>
    ''' Filled, then outlined, like Polygon. The pixel sizes and nCount are for a device that builds
    ''' the curve from vertices; this one draws it whole and leaves nCount as it is.
    ''' </summary>
    Public Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Ellipse
        Dim oGraphics As Graphics = Surface()
        Dim tBox As RectangleF = Box(fLeft, fTop, fRight, fBottom)
        Using oBrush As New SolidBrush(ToColor(lFillColor)), oPen As Pen = NewPen(lLineColor)
            oGraphics.FillEllipse(oBrush, tBox)
            oGraphics.DrawEllipse(oPen, tBox)
        End Using
    End Sub

    ''' <summary>
    ''' The arc of the ellipse in the box from fStartAngle over fSweepAngle, both in radians,
    ''' clockwise on the screen. The pixel sizes and nCount are as for Ellipse.
    ''' </summary>
    Public Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Arc
        Dim tBox As RectangleF = Box(fLeft, fTop, fRight, fBottom)
        If tBox.Width <= 0 OrElse tBox.Height <= 0 Then Exit Sub
        Using oPen As Pen = NewPen(lLineColor)
            Surface().DrawArc(oPen, tBox, CSng(fStartAngle * 180 / Math.PI), CSng(fSweepAngle * 180 / Math.PI))
        End Using
    End Sub

    ''' <summary>
    ''' A mark of 7 by 7 pixels from (fX, fY) down and right: a green triangle pointing up for a
    ''' long signal, a red one pointing down for a short signal, a cross in ForeColor for an exit.
    ''' </summary>
    Public Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single) Implements IOTPicture.DrawSignal
        Dim fRight As Single = fX + mfSIGNAL_SIZE
        Dim fBottom As Single = fY + mfSIGNAL_SIZE
        Dim fMiddle As Single = fX + mfSIGNAL_SIZE / 2
        If (nSignal And mnSIGNALS_LONG) <> 0 Then
            Polygon(New Single() {fX, fMiddle, fRight}, New Single() {fBottom, fY, fBottom}, 3, FromColor(Color.Green), FromColor(Color.Green))
        ElseIf (nSignal And mnSIGNALS_SHORT) <> 0 Then
            Polygon(New Single() {fX, fRight, fMiddle}, New Single() {fY, fY, fBottom}, 3, FromColor(Color.Red), FromColor(Color.Red))
        ElseIf (nSignal And mnSIGNALS_EXIT) <> 0 Then
            Line(0, fX, fY, fRight, fBottom, mlForeColor)
            Line(0, fX, fBottom, fRight, fY, mlForeColor)
        End If
    End Sub

    ''' <summary>
    ''' Draws a System.Drawing.Image into the box; pixels of TransparentColor, when given, are left
    ''' out. Other pictures draw nothing.
    ''' </summary>
    Public Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object) Implements IOTPicture.DrawBitmap
        Dim oImage As Image = TryCast(oPicture, Image)
        If oImage Is Nothing Then Exit Sub
        Using oAttributes As New ImageAttributes()
            If TransparentColor IsNot Nothing Then oAttributes.SetColorKey(ObjectColor(TransparentColor), ObjectColor(TransparentColor))
            Surface().DrawImage(oImage, Rectangle.Round(New RectangleF(fX, fY, Width, Height)), 0, 0, oImage.Width, oImage.Height, GraphicsUnit.Pixel, oAttributes)
        End Using
    End Sub

    ''' <summary>
    ''' Textures are blank: each call hands out a new handle, and Texture draws nothing with it.
    ''' </summary>
    Public Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Integer) As Integer Implements IOTPicture.LoadTexture
        mlLastTexture += 1
        Return mlLastTexture
    End Function

    Public Sub Texture(ByVal lTextureId As Integer, ByVal lColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTPicture.Texture
    End Sub

    Public Sub Refresh() Implements IOTPicture.Refresh
        moControl.Invalidate()
    End Sub

#End Region

#Region " Text "

    ''' <summary>
    ''' Draws sText in the box as DrawText does with the same flags (enuTextFormat): aligned in the
    ''' box, clipped to it unless NoClip, on one line unless WordBreak; CalcRect draws nothing. A
    ''' box of zero width or height does not limit the text.
    ''' </summary>
    Public Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal vColor As Object, ByVal vFont As Object, ByVal nFormat As enuTextFormat) Implements IOTPicture.Text
        If String.IsNullOrEmpty(sText) OrElse (nFormat And enuTextFormat.enuTextFormatCalcRect) <> 0 Then Exit Sub
        If (nFormat And enuTextFormat.enuTextFormatSingleLine) <> 0 Then sText = sText.Replace(vbCrLf, " ").Replace(vbLf, " ")
        Using oBrush As New SolidBrush(ObjectColor(vColor)), oFormat As New StringFormat()
            If (nFormat And enuTextFormat.enuTextFormatRight) <> 0 Then
                oFormat.Alignment = StringAlignment.Far
            ElseIf (nFormat And enuTextFormat.enuTextFormatHCenter) <> 0 Then
                oFormat.Alignment = StringAlignment.Center
            End If
            If (nFormat And enuTextFormat.enuTextFormatBottom) <> 0 Then
                oFormat.LineAlignment = StringAlignment.Far
            ElseIf (nFormat And enuTextFormat.enuTextFormatVCenter) <> 0 Then
                oFormat.LineAlignment = StringAlignment.Center
            End If
            If (nFormat And enuTextFormat.enuTextFormatWordBreak) = 0 Then oFormat.FormatFlags = oFormat.FormatFlags Or StringFormatFlags.NoWrap
            If (nFormat And enuTextFormat.enuTextFormatNoClip) <> 0 Then oFormat.FormatFlags = oFormat.FormatFlags Or StringFormatFlags.NoClip
            If (nFormat And enuTextFormat.enuTextFormatNoPrefix) = 0 Then oFormat.HotkeyPrefix = HotkeyPrefix.Show
            Surface().DrawString(sText, ObjectFont(vFont), oBrush, New RectangleF(fX, fY, Math.Max(0, Width), Math.Max(0, Height)), oFormat)
        End Using
    End Sub

    ''' <summary>
    ''' Draws sText from (fX, fY) in lColor, as ExtTextOut does: nOption ETO_OPAQUE (2) fills the
    ''' rectangle with BackColor first, ETO_CLIPPED (4) clips the text to it.
    ''' </summary>
    Public Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Integer, ByRef oFont As Object) Implements IOTPicture.ClipText
        Dim oGraphics As Graphics = Surface()
        Dim tBox As RectangleF = Box(fLeft, fTop, fRight, fBottom)
        Dim oState As GraphicsState = oGraphics.Save()
        If (nOption And mnETO_OPAQUE) <> 0 Then
            Using oBrush As New SolidBrush(ToColor(mlBackColor))
                oGraphics.FillRectangle(oBrush, tBox)
            End Using
        End If
        If (nOption And mnETO_CLIPPED) <> 0 Then oGraphics.IntersectClip(tBox)
        Using oBrush As New SolidBrush(ToColor(lColor))
            oGraphics.DrawString(sText, ObjectFont(oFont), oBrush, fX, fY)
        End Using
        oGraphics.Restore(oState)
    End Sub

    Public Function TextWidth(ByVal sText As String) As Single Implements IOTPicture.TextWidth
        Return TextWidthEx(sText, Nothing)
    End Function

    Public Function TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single Implements IOTPicture.TextWidthEx
        FitToControl()
        Return moFrameGraphics.MeasureString(sText, ObjectFont(oFont)).Width
    End Function

    Public Function TextHeight(ByVal sText As String) As Single Implements IOTPicture.TextHeight
        Return TextHeightEx(sText, Nothing)
    End Function

    Public Function TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single Implements IOTPicture.TextHeightEx
        FitToControl()
        Return moFrameGraphics.MeasureString(sText, ObjectFont(oFont)).Height
    End Function

    ''' <summary>
    ''' The graph font is a System.Drawing.Font; text given no font of that type draws with it.
    ''' </summary>
    Public Function GetGraphFont() As Object Implements IOTPicture.GetGraphFont
        Return moGraphFont
    End Function

    Public Sub SetGraphFont(ByVal oFont As Object) Implements IOTPicture.SetGraphFont
        moGraphFont = DirectCast(oFont, Font)
    End Sub

#End Region

#Region " Buffers "

    ''' <summary>
    ''' A new buffer: a transparent bitmap the size of the control. Drawing goes into it while it
    ''' is enabled; DrawBuffer puts it on the picture. Buffers show in the order DrawBuffer is
    ''' called, so lZOrder is not kept.
    ''' </summary>
    Public Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Integer Implements IOTPicture.CreateBuffer
        Dim oBuffer As New CBuffer
        FitToControl()
        NewBitmap(oBuffer.oBitmap, oBuffer.oGraphics, moFrame.Size)
        mlLastBuffer += 1
        mcolBuffers.Add(mlLastBuffer, oBuffer)
        Return mlLastBuffer
    End Function

    Public Sub DestroyBuffer(ByVal lHandle As Integer) Implements IOTPicture.DestroyBuffer
        Dim oBuffer As CBuffer = Nothing
        If Not mcolBuffers.TryGetValue(lHandle, oBuffer) Then Exit Sub
        oBuffer.oGraphics.Dispose()
        oBuffer.oBitmap.Dispose()
        mcolBuffers.Remove(lHandle)
        If mlTargetBuffer = lHandle Then mlTargetBuffer = 0
    End Sub

    ''' <summary>
    ''' Enabled, the buffer takes the drawing that follows (while BufferDrawing is True); disabled,
    ''' drawing goes to the picture again. lScale is not needed: the buffer is in pixels too.
    ''' </summary>
    Public Sub EnableBuffer(ByVal lHandle As Integer, ByVal bEnable As Boolean, ByVal lScale As Integer) Implements IOTPicture.EnableBuffer
        If bEnable Then
            mlTargetBuffer = lHandle
        ElseIf mlTargetBuffer = lHandle Then
            mlTargetBuffer = 0
        End If
    End Sub

    Public Sub ClearBuffer(ByVal lHandle As Integer) Implements IOTPicture.ClearBuffer
        Dim oBuffer As CBuffer = Nothing
        FitToControl()
        If Not mcolBuffers.TryGetValue(lHandle, oBuffer) Then Exit Sub
        oBuffer.oGraphics.ResetClip()
        oBuffer.oGraphics.Clear(Color.Transparent)
    End Sub

    Public Sub DrawBuffer(ByVal lHandle As Integer) Implements IOTPicture.DrawBuffer
        Dim oBuffer As CBuffer = Nothing
        FitToControl()
        If Not mcolBuffers.TryGetValue(lHandle, oBuffer) Then Exit Sub
        moFrameGraphics.ResetClip()
        moFrameGraphics.DrawImageUnscaled(oBuffer.oBitmap, 0, 0)
    End Sub

    ''' <summary>
    ''' A bitmap keeps no vertices or lines to pick from: this draws the whole buffer.
    ''' </summary>
    Public Sub DrawBufferEx(ByVal lHandle As Integer, ByVal lDrawStartVertex As Integer, ByVal lDrawNumVertices As Integer, ByVal lDrawStartLine As Integer, ByVal lDrawNumLines As Integer) Implements IOTPicture.DrawBufferEx
        DrawBuffer(lHandle)
    End Sub

    ''' <summary>
    ''' True: drawing goes into the enabled buffer; False: straight onto the picture.
    ''' </summary>
    Public Property BufferDrawing() As Boolean Implements IOTPicture.BufferDrawing
        Get
            Return mbBufferDrawing
        End Get
        Set(ByVal Value As Boolean)
            mbBufferDrawing = Value
        End Set
    End Property

#End Region

#Region " Scales "

    ''' <summary>
    ''' A scale whose device and user rectangles are both the control's client area in pixels.
    ''' </summary>
    Private Function PixelScale() As TypeUserScale
        Dim tEntry As TypeUserScale
        FitToControl()
        tEntry.bUsed = True
        tEntry.nChartZone = enuPCDChartZone.enuChartZoneNone
        tEntry.tDevScale.fWidth = moFrame.Width
        tEntry.tDevScale.fHeight = moFrame.Height
        tEntry.tUserScale = tEntry.tDevScale
        Return tEntry
    End Function

    Private Function AddScale(ByVal tEntry As TypeUserScale) As Integer
        mcolScales.Add(tEntry)
        Return mcolScales.Count - 1
    End Function

    ''' <summary>
    ''' A scale of the zone over the whole control: user coordinates from (fOriX, fOriY) over
    ''' (fExtX, fExtY), as a picture box's ScaleLeft/Top/Width/Height. It becomes the zone's scale.
    ''' </summary>
    Public Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer Implements IOTPicture.CreateScale
        Dim tEntry As TypeUserScale = PixelScale()
        For nScale As Integer = 0 To mcolScales.Count - 1
            If mcolScales(nScale).nChartZone = nGraphZone AndAlso mcolScales(nScale).bUseThisScale Then
                Dim tOther As TypeUserScale = mcolScales(nScale)
                tOther.bUseThisScale = False
                mcolScales(nScale) = tOther
            End If
        Next
        tEntry.nChartZone = nGraphZone
        tEntry.bUseThisScale = True
        tEntry.tUserScale.fOriginX = fOriX
        tEntry.tUserScale.fOriginY = fOriY
        tEntry.tUserScale.fWidth = fExtX
        tEntry.tUserScale.fHeight = fExtY
        Return AddScale(tEntry)
    End Function

    Public Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScale
        Return CreateUserDevScaleEx(False, fDevX, fDevY, fDevWidth, fDevHeight, fUserX, fUserY, fUserWidth, fUserHeight)
    End Function

    ''' <summary>
    ''' With bLog the user Y axis is logarithmic.
    ''' </summary>
    Public Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScaleEx
        Dim tEntry As TypeUserScale = PixelScale()
        tEntry.bLogScale = bLog
        tEntry.tDevScale.fOriginX = fDevX
        tEntry.tDevScale.fOriginY = fDevY
        tEntry.tDevScale.fWidth = fDevWidth
        tEntry.tDevScale.fHeight = fDevHeight
        tEntry.tUserScale.fOriginX = fUserX
        tEntry.tUserScale.fOriginY = fUserY
        tEntry.tUserScale.fWidth = fUserWidth
        tEntry.tUserScale.fHeight = fUserHeight
        Return AddScale(tEntry)
    End Function

    Public Function Create3DIdentityScale() As Integer Implements IOTPicture.Create3DIdentityScale
        Return AddScale(PixelScale())
    End Function

    Public Sub DestroyScale(ByVal nScale As Integer) Implements IOTPicture.DestroyScale
        Dim tEntry As TypeUserScale = mcolScales(nScale)
        tEntry.bUsed = False
        tEntry.bUseThisScale = False
        mcolScales(nScale) = tEntry
    End Sub

    ''' <summary>
    ''' The zone's scale, or -1 when it has none.
    ''' </summary>
    Public Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer Implements IOTPicture.GetScale
        For nScale As Integer = 0 To mcolScales.Count - 1
            If mcolScales(nScale).bUsed AndAlso mcolScales(nScale).bUseThisScale AndAlso mcolScales(nScale).nChartZone = nGraphZone Then Return nScale
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Gives the zone's scale the user rectangle of nFromScale; False when the zone has no scale.
    ''' </summary>
    Public Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean Implements IOTPicture.SetChartAreaUserScaleFrom
        Dim nScale As Integer = GetScale(nGraphZone)
        If nScale < 0 Then Return False
        Dim tEntry As TypeUserScale = mcolScales(nScale)
        tEntry.tUserScale = mcolScales(nFromScale).tUserScale
        tEntry.bLogScale = mcolScales(nFromScale).bLogScale
        mcolScales(nScale) = tEntry
        Return True
    End Function

    Public Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single) Implements IOTPicture.GetScaleInfo
        Dim tRect As tScale = If(bUserScale, mcolScales(nScale).tUserScale, mcolScales(nScale).tDevScale)
        fOriginX = tRect.fOriginX
        fOriginY = tRect.fOriginY
        fWidth = tRect.fWidth
        fHeight = tRect.fHeight
    End Sub

    Public ReadOnly Property UserScales(ByVal nScale As Integer) As TypeUserScale Implements IOTPicture.UserScales
        Get
            Return mcolScales(nScale)
        End Get
    End Property

    ''' <summary>
    ''' The origin and extent of a user axis, in logarithms for the Y axis of a log scale.
    ''' </summary>
    Private Sub UserAxis(ByVal tEntry As TypeUserScale, ByVal bY As Boolean, ByRef fOrigin As Double, ByRef fExtent As Double)
        If Not bY Then
            fOrigin = tEntry.tUserScale.fOriginX
            fExtent = tEntry.tUserScale.fWidth
        ElseIf tEntry.bLogScale Then
            fOrigin = Math.Log(tEntry.tUserScale.fOriginY)
            fExtent = Math.Log(tEntry.tUserScale.fOriginY + tEntry.tUserScale.fHeight) - fOrigin
        Else
            fOrigin = tEntry.tUserScale.fOriginY
            fExtent = tEntry.tUserScale.fHeight
        End If
    End Sub

    Private Shared Function Map(ByVal f As Double, ByVal fFromOrigin As Double, ByVal fFromExtent As Double, ByVal fToOrigin As Double, ByVal fToExtent As Double) As Double
        If fFromExtent = 0 Then Return fToOrigin
        Return fToOrigin + (f - fFromOrigin) * fToExtent / fFromExtent
    End Function

    Private Function ToDev(ByVal nScale As Integer, ByVal bY As Boolean, ByVal fUser As Single) As Single
        Dim tEntry As TypeUserScale = mcolScales(nScale)
        Dim fOrigin, fExtent As Double
        Dim f As Double = fUser
        UserAxis(tEntry, bY, fOrigin, fExtent)
        If bY AndAlso tEntry.bLogScale Then f = Math.Log(f)
        If bY Then Return CSng(Map(f, fOrigin, fExtent, tEntry.tDevScale.fOriginY, tEntry.tDevScale.fHeight))
        Return CSng(Map(f, fOrigin, fExtent, tEntry.tDevScale.fOriginX, tEntry.tDevScale.fWidth))
    End Function

    Private Function ToUser(ByVal nScale As Integer, ByVal bY As Boolean, ByVal fDev As Single) As Single
        Dim tEntry As TypeUserScale = mcolScales(nScale)
        Dim fOrigin, fExtent, f As Double
        UserAxis(tEntry, bY, fOrigin, fExtent)
        If bY Then
            f = Map(fDev, tEntry.tDevScale.fOriginY, tEntry.tDevScale.fHeight, fOrigin, fExtent)
            If tEntry.bLogScale Then f = Math.Exp(f)
        Else
            f = Map(fDev, tEntry.tDevScale.fOriginX, tEntry.tDevScale.fWidth, fOrigin, fExtent)
        End If
        Return CSng(f)
    End Function

    Public Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single Implements IOTPicture.XDevToUser
        Return ToUser(nScale, False, fDevX)
    End Function

    Public Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single Implements IOTPicture.YDevToUser
        Return ToUser(nScale, True, fDevY)
    End Function

    Public Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single Implements IOTPicture.XUserToDev
        Return ToDev(nScale, False, fUserX)
    End Function

    Public Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single Implements IOTPicture.YUserToDev
        Return ToDev(nScale, True, fUserY)
    End Function

    ''' <summary>
    ''' The device holds no prices, so bPriceMagnet has nothing to snap to.
    ''' </summary>
    Public Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements IOTPicture.PointDevToUser
        fUserX = ToUser(nScale, False, fDevX)
        fUserY = ToUser(nScale, True, fDevY)
        Return True
    End Function

    Public Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements IOTPicture.PointUserToDev
        fDevX = ToDev(nScale, False, fUserX)
        fDevY = ToDev(nScale, True, fUserY)
        Return True
    End Function

    Private Shared Function Inside(ByVal f As Single, ByVal fOrigin As Single, ByVal fExtent As Single, ByVal bIncludeBorder As Boolean) As Boolean
        Dim fLow As Single = Math.Min(fOrigin, fOrigin + fExtent)
        Dim fHigh As Single = Math.Max(fOrigin, fOrigin + fExtent)
        If bIncludeBorder Then Return f >= fLow AndAlso f <= fHigh
        Return f > fLow AndAlso f < fHigh
    End Function

    ''' <summary>
    ''' Whether the user point lies in the scale's user rectangle, border included.
    ''' </summary>
    Public Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean Implements IOTPicture.PointVisible
        Dim tRect As tScale = mcolScales(nScale).tUserScale
        Return Inside(fX, tRect.fOriginX, tRect.fWidth, True) AndAlso Inside(fY, tRect.fOriginY, tRect.fHeight, True)
    End Function

    ''' <summary>
    ''' Whether the device point lies in the scale's device rectangle.
    ''' </summary>
    Public Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean Implements IOTPicture.WithinArea
        Dim tRect As tScale = mcolScales(nScale).tDevScale
        Return Inside(fX, tRect.fOriginX, tRect.fWidth, bIncludeBorder) AndAlso Inside(fY, tRect.fOriginY, tRect.fHeight, bIncludeBorder)
    End Function

    ''' <summary>
    ''' The device's units are the control's pixels, so its coordinates are the monitor's already.
    ''' </summary>
    Public Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single) Implements IOTPicture.ScaleScreenCoordinates
        fXAdjusted = fX
        fYAdjusted = fY
    End Sub

    Public ReadOnly Property OnePixelSizeX() As Single Implements IOTPicture.OnePixelSizeX
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property OnePixelSizeY() As Single Implements IOTPicture.OnePixelSizeY
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Sets the clip rectangle of later drawing while UseClip is True: from the zone's user point
    ''' (fUserX, fUserY) moved by the pixel offsets, fDevWidth by fDevHeight pixels. False when the
    ''' zone has no scale.
    ''' </summary>
    Public Function Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean Implements IOTPicture.Clip
        Dim nScale As Integer = GetScale(nChartZone)
        If nScale < 0 Then Return False
        Dim fX As Single = ToDev(nScale, False, fUserX) + fHPixelOffset
        Dim fY As Single = ToDev(nScale, True, fUserY) + fVPixelOffset
        mtClip = Box(fX, fY, fX + fDevWidth, fY + fDevHeight)
        Return True
    End Function

    Public Property UseClip() As Boolean Implements IOTPicture.UseClip
        Get
            Return mbUseClip
        End Get
        Set(ByVal Value As Boolean)
            mbUseClip = Value
        End Set
    End Property

#End Region

#Region " Plot areas and what the device keeps for its caller "

    ''' <summary>
    ''' The first free user plot zone (Plot1 to Plot16), captioned sCaption, or enuChartZoneNone
    ''' when all are taken.
    ''' </summary>
    Public Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone Implements IOTPicture.GetPlotArea
        For nZone As enuPCDChartZone = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
            If mcolPlotAreas.Add(nZone) Then
                mcolCaptions(nZone) = sCaption
                Return nZone
            End If
        Next
        Return enuPCDChartZone.enuChartZoneNone
    End Function

    Public Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone) Implements IOTPicture.ReleasePlotArea
        mcolPlotAreas.Remove(nPlotArea)
        mcolCaptions.Remove(nPlotArea)
    End Sub

    Default Public Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String Implements IOTPicture.PlotCaption
        Get
            Dim sCaption As String = Nothing
            If mcolCaptions.TryGetValue(nPlotArea, sCaption) Then Return sCaption
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            mcolCaptions(nPlotArea) = Value
        End Set
    End Property

    Public Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements IOTPicture.GetDefaultSettings
        Return mcolDefaultSettings.TryGetValue(nGraphType, oSettings)
    End Function

    Public Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements IOTPicture.SetDefaultSettings
        mcolDefaultSettings(nGraphType) = oSettings
        Return True
    End Function

    ''' <summary>
    ''' The device keeps no graphs or bars: the chart keeps them and draws its own crosshairs.
    ''' </summary>
    Public Sub GraphChange(ByRef oGraph As IOTGraph) Implements IOTPicture.GraphChange
    End Sub

    Public Sub GraphSelChange(ByRef oGraph As IOTGraph) Implements IOTPicture.GraphSelChange
    End Sub

    Public Sub CancelGraph(ByVal oGraph As IOTGraph) Implements IOTPicture.CancelGraph
    End Sub

    Public Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx) Implements IOTPicture.RecalcChart
    End Sub

    Public Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Integer) Implements IOTPicture.SetCrossHairs
    End Sub

    Public ReadOnly Property LeftTBO() As Integer Implements IOTPicture.LeftTBO
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property RightTBO() As Integer Implements IOTPicture.RightTBO
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' False: this is not the Direct3D device, and the chart draws for a plain one.
    ''' </summary>
    Public ReadOnly Property API() As Boolean Implements IOTPicture.API
        Get
            Return False
        End Get
    End Property

    Public Sub AsyncSetFocus(ByVal lWndLostFocus As Integer) Implements IOTPicture.AsyncSetFocus
        If moControl.IsHandleCreated Then moControl.BeginInvoke(New Action(Sub() moControl.Focus()))
    End Sub

    Public ReadOnly Property hWnd() As Integer Implements IOTPicture.hWnd
        Get
            Return moControl.Handle.ToInt32()
        End Get
    End Property

    Public Property LineStyle() As enuLineStyle Implements IOTPicture.LineStyle
        Get
            Return mnLineStyle
        End Get
        Set(ByVal Value As enuLineStyle)
            mnLineStyle = Value
        End Set
    End Property

    Public Property LineWidth() As Short Implements IOTPicture.LineWidth
        Get
            Return mnLineWidth
        End Get
        Set(ByVal Value As Short)
            mnLineWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' The colour a new size starts the picture with and ClipText's opaque fill.
    ''' </summary>
    Public Property BackColor() As Integer Implements IOTPicture.BackColor
        Get
            Return mlBackColor
        End Get
        Set(ByVal Value As Integer)
            mlBackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The colour of text given no colour, and of exit signals.
    ''' </summary>
    Public Property ForeColor() As Integer Implements IOTPicture.ForeColor
        Get
            Return mlForeColor
        End Get
        Set(ByVal Value As Integer)
            mlForeColor = Value
        End Set
    End Property

    Public Property FillColor() As Integer Implements IOTPicture.FillColor
        Get
            Return mlFillColor
        End Get
        Set(ByVal Value As Integer)
            mlFillColor = Value
        End Set
    End Property

    Public Property FillStyle() As enuFillStyle Implements IOTPicture.FillStyle
        Get
            Return mnFillStyle
        End Get
        Set(ByVal Value As enuFillStyle)
            mnFillStyle = Value
        End Set
    End Property

    Public Property DrawMode() As enuPCDDrawMode Implements IOTPicture.DrawMode
        Get
            Return mnDrawMode
        End Get
        Set(ByVal Value As enuPCDDrawMode)
            mnDrawMode = Value
        End Set
    End Property

    Public Property PriceScalePosition() As enuPriceScalePosition Implements IOTPicture.PriceScalePosition
        Get
            Return mnPriceScalePosition
        End Get
        Set(ByVal Value As enuPriceScalePosition)
            mnPriceScalePosition = Value
        End Set
    End Property

    Public Property CurrentX() As Single Implements IOTPicture.CurrentX
        Get
            Return mfCurrentX
        End Get
        Set(ByVal Value As Single)
            mfCurrentX = Value
        End Set
    End Property

    Public Property CurrentY() As Single Implements IOTPicture.CurrentY
        Get
            Return mfCurrentY
        End Get
        Set(ByVal Value As Single)
            mfCurrentY = Value
        End Set
    End Property

    Public Property TextAlign() As Integer Implements IOTPicture.TextAlign
        Get
            Return mnTextAlign
        End Get
        Set(ByVal Value As Integer)
            mnTextAlign = Value
        End Set
    End Property

    Public Property hDC() As Integer Implements IOTPicture.hDC
        Get
            Return mlHDC
        End Get
        Set(ByVal Value As Integer)
            mlHDC = Value
        End Set
    End Property

    Public Property DrawScale() As Integer Implements IOTPicture.DrawScale
        Get
            Return mnDrawScale
        End Get
        Set(ByVal Value As Integer)
            mnDrawScale = Value
        End Set
    End Property

    Public Property MousePointer() As Integer Implements IOTPicture.MousePointer
        Get
            Return mnMousePointer
        End Get
        Set(ByVal Value As Integer)
            mnMousePointer = Value
        End Set
    End Property

    Public Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer Implements IOTPicture.Palette
        Get
            Dim lColor As Integer
            mcolPalette.TryGetValue(nPaletteIndex, lColor)
            Return lColor
        End Get
        Set(ByVal Value As Integer)
            mcolPalette(nPaletteIndex) = Value
        End Set
    End Property

    Public Property PriceMagnet() As Boolean Implements IOTPicture.PriceMagnet
        Get
            Return mbPriceMagnet
        End Get
        Set(ByVal Value As Boolean)
            mbPriceMagnet = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Lets go of the control and frees the bitmaps.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If moControl Is Nothing Then Exit Sub
        RemoveHandler moControl.Paint, AddressOf Control_Paint
        RemoveHandler moControl.Resize, AddressOf Control_Resize
        For lHandle As Integer = 1 To mlLastBuffer
            DestroyBuffer(lHandle)
        Next
        moFrameGraphics.Dispose()
        moFrame.Dispose()
        moControl = Nothing
    End Sub

End Class
