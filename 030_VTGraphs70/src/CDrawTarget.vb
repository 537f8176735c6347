Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' The chart's price target: one point (date, price), drawn as a marker at its bar and price
''' with a level line from the last bar shown to it. Its settings (point, line style and colour,
''' zone, timeframe) are a CDrawSettingsTarget.
''' </summary>
<ComClass(CDrawTargetClassID, CDrawTargetInterfaceID)> _
Public Class CDrawTarget
    Implements IOTGraph

    ''' <summary>
    ''' enuGraphProp.enuGraphPropUpdateModel: True takes the properties set and draws the target
    ''' again.
    ''' </summary>
    Private Const GRAPHPROP_UPDATEMODEL As Short = -9991

    ''' <summary>
    ''' The one settings record for this target: its point (dX1, fY1), line style, width, colour,
    ''' zone and timeframe. It is ReadOnly, so GetSettings serializes this same object and
    ''' SetSettings refills it in place.
    ''' </summary>
    Private ReadOnly moSettings As New CDrawSettingsTarget
    ''' <summary>
    ''' Set by Initialize and cleared by Terminate. While it is Nothing, Draw draws nothing and
    ''' SetProperties skips the scale lookup and the GraphChange call.
    ''' </summary>
    Private moPicture As IOTPicture
    ''' <summary>
    ''' Needed by TargetTBO and Draw. GetProperties returns no points while it is Nothing.
    ''' </summary>
    Private moDP As IOTDP
    ''' <summary>
    ''' Holds the zone's scale. It changes only through the GraphScale setter, or through a zone
    ''' change in SetProperties made while a picture is set.
    ''' </summary>
    Private mlGraphScale As Integer
    Private mbSelected As Boolean
    ''' <summary>
    ''' Set True by Initialize, Refresh, the Selected setter, an UpdateModel of True and a
    ''' successful SetSettings. Only a Draw that finishes both drawing calls clears it.
    ''' </summary>
    Private mbDirty As Boolean
    Private moTag As Object

    Public Sub New()
        moSettings.nChartZone = enuPCDChartZone.enuChartZonePricePlot
        moSettings.lLineStyle = enuLineStyle.enuLineStyleSolid
        moSettings.lLineWidth = 1
        moSettings.lColor = ColorTranslator.ToOle(Color.Yellow)
    End Sub

    ''' <summary>
    ''' The target's bar on the data's timeline (the data must be set).
    ''' </summary>
    Private Function TargetTBO() As Single
        ' The date is converted with the data's current periodicity and compression, not the
        ' nPeriod and nCompression stored in the settings. The marker therefore follows the bars
        ' that are loaded now.
        Return moDP.ConvertDateToTBO(moSettings.dX1, moDP.Periodicity, moDP.Compression)
    End Function

    Private Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        moPicture = oPicture
        moDP = oDP
        If Not oDP Is Nothing Then
            ' Copies the data's timeframe into the settings so the saved record carries it. A
            ' Nothing oDP leaves the stored timeframe unchanged.
            moSettings.nPeriod = oDP.Periodicity
            moSettings.nCompression = oDP.Compression
        End If
        mbDirty = True
    End Sub

    Private Sub Terminate() Implements IOTGraph.Terminate
        moPicture = Nothing
        moDP = Nothing
    End Sub

    ''' <summary>
    ''' The level line from the last bar drawn to the target, and a box of BOX_DIM pixels round it
    ''' (filled while selected).
    ''' </summary>
    Private Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw
        Dim sNativeInfo As String = String.Empty
        Try
            ' Each of these cases returns without clearing mbDirty, so the target still reports
            ' itself dirty.
            If moPicture Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec = 0 OrElse IsEmpty Then Exit Sub
            Dim fTBO As Single = TargetTBO()
            Dim fPrice As Single = moSettings.fY1
            ' Half the box size in chart units: BOX_DIM pixels times the size of one pixel on each
            ' axis. The box therefore keeps the same size on screen at any zoom.
            Dim fDX As Single = BOX_DIM * moPicture.OnePixelSizeX
            Dim fDY As Single = BOX_DIM * moPicture.OnePixelSizeY

            With moPicture
                .LineStyle = CType(moSettings.lLineStyle, enuLineStyle)
                .LineWidth = CShort(moSettings.lLineWidth)
                ' The line starts at the TBO of nEndRec, clamped to 0..NumRec-1. With NumRec 100,
                ' nEndRec 250 gives record 99 and nEndRec -3 gives record 0. The line runs level
                ' at the target price.
                .LineIntoMargin(0, moDP.TBO(Math.Max(0, Math.Min(nEndRec, moDP.NumRec - 1))), fPrice, fTBO, fPrice, moSettings.lColor)
                ' BF fills the box in SELECTEDCOLOR while the target is selected. B draws only its
                ' outline, in the line colour. The corners are fTBO±fDX and fPrice±fDY.
                .Line(If(mbSelected, enuLineFlags.BF, enuLineFlags.B), fTBO - fDX, fPrice + fDY, fTBO + fDX, fPrice - fDY, If(mbSelected, SELECTEDCOLOR, moSettings.lColor))
            End With
            ' Reached only when both drawing calls return without an exception.
            mbDirty = False
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseDown
        ' The target takes no mouse or key input. Like the other handlers below, this one reports
        ' the event as not handled.
        Return False
    End Function

    Private Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseMove
        Return False
    End Function

    Private Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseUp
        Return False
    End Function

    Private Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        Return False
    End Function

    Private Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.DblClick
        Return False
    End Function

    Private Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        Return False
    End Function

    Private Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.Delete
        Return False
    End Function

    Private Function DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings
        Return False
    End Function

    Private Sub Refresh() Implements IOTGraph.Refresh
        ' Only marks the target dirty. The drawing itself happens on the next Draw.
        mbDirty = True
    End Sub

    Private Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean Implements IOTGraph.IsOutdated
        ' A target never reports itself outdated, whatever data or range is passed.
        Return False
    End Function

    ''' <summary>
    ''' enuGraphPoints: the target as one point (TBO on the data's timeline, price); Nothing
    ''' before the target is on a chart's data.
    ''' </summary>
    Private Function GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
        Select Case nPropId
            Case enuGraphProp.enuGraphPoints
                ' TargetTBO would dereference moDP, so without data there is no point to return.
                If moDP Is Nothing Then Return Nothing
                Return New PointF() {New PointF(TargetTBO(), moSettings.fY1)}
            Case enuGraphProp.enuGraphPropChartZone
                Return moSettings.nChartZone
            Case enuGraphProp.enuGraphType
                Return enuGraphType.enuGraphTypeTarget
        End Select
        ' Any other id gives Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' The zone, the line style, the target's date and price; UpdateModel True draws the target
    ''' with them.
    ''' </summary>
    Private Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
        ' These cases only change the settings. Nothing is redrawn until GRAPHPROP_UPDATEMODEL
        ' arrives with True.
        Select Case nPropId
            Case enuGraphProp.enuGraphPropChartZone
                moSettings.nChartZone = CType(oValue, enuPCDChartZone)
                ' Keeps GraphScale matched to the new zone. Without a picture, the old scale
                ' stays.
                If Not moPicture Is Nothing Then mlGraphScale = moPicture.GetScale(moSettings.nChartZone)
            Case enuTrendlineProp.enuLinePropStyle
                moSettings.lLineStyle = CInt(oValue)
            Case enuTrendlineProp.enuLinePropDate1
                ' Any date other than Date.MinValue makes IsEmpty False, which lets Draw proceed.
                moSettings.dX1 = CDate(oValue)
            Case enuTrendlineProp.enuLinePropPrice1
                moSettings.fY1 = CSng(oValue)
            Case GRAPHPROP_UPDATEMODEL
                ' False is ignored. True marks the target dirty and reports the change to the
                ' picture through GraphChange.
                If CBool(oValue) Then
                    mbDirty = True
                    If Not moPicture Is Nothing Then moPicture.GraphChange(Me)
                End If
        End Select
    End Sub

    Private ReadOnly Property Type() As enuGraphType Implements IOTGraph.Type
        Get
            Return enuGraphType.enuGraphTypeTarget
        End Get
    End Property

    Private Property GraphScale() As Integer Implements IOTGraph.GraphScale
        Get
            Return mlGraphScale
        End Get
        Set(ByVal Value As Integer)
            mlGraphScale = Value
        End Set
    End Property

    Private ReadOnly Property Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            Return mbDirty
        End Get
    End Property

    Private Property Selected() As Boolean Implements IOTGraph.Selected
        Get
            Return mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
            ' Selection switches the box between filled and outlined, so the target must be
            ' redrawn.
            mbDirty = True
        End Set
    End Property

    Private Property DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return moDP
        End Get
        Set(ByVal Value As IOTDP)
            ' Unlike Initialize, this neither copies the timeframe into the settings nor marks the
            ' target dirty.
            moDP = Value
        End Set
    End Property

    Private ReadOnly Property PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Return moPicture
        End Get
    End Property

    ''' <summary>
    ''' The settings as the chart stores them: the CDrawSettingsTarget record.
    ''' </summary>
    Private Function GetSettings() As Object Implements IOTGraph.GetSettings
        Return moSettings.WriteToBinary()
    End Function

    Private Sub SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
        ' Only a load that reports success marks the target for redrawing. A value that is not a
        ' Byte array fails the CType cast.
        If moSettings.LoadFromBinary(CType(oValue, Byte())) Then mbDirty = True
    End Sub

    Private ReadOnly Property IsEmpty() As Boolean Implements IOTGraph.IsEmpty
        Get
            ' Date.MinValue is the default of a Date, and the constructor leaves dX1 unset. A
            ' target is therefore empty until a date is set or loaded.
            Return moSettings.dX1 = Date.MinValue
        End Get
    End Property

    Private Function GetTag() As Object Implements IOTGraph.GetTag
        Return moTag
    End Function

    Private Sub SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
        moTag = oValue
    End Sub

    Private ReadOnly Property Name() As String Implements IOTGraph.Name
        Get
            Return "Target"
        End Get
    End Property

    Private Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
        ' The target lies at its date and price, whatever the chart's size.
    End Sub

End Class
