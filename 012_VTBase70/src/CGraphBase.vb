Option Strict Off
Option Explicit On

''' <summary>
''' Base of the graphs that a graph manager draws on a chart. Initialize hands the graph its
''' picture, its manager and the chart's data (kept in moDP); Draw and the mouse handlers take the
''' origin and size of the area the graph draws in.
''' </summary>
Public MustInherit Class CGraphBase

    ''' <summary>
    ''' The chart's data the graph draws over; Nothing until Initialize and after Terminate.
    ''' </summary>
    Protected moDP As COTDPBase

    Public MustOverride Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
    Public MustOverride Sub Terminate()
    Public MustOverride Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

    Public MustOverride Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Public MustOverride Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Public MustOverride Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

    Public MustOverride Function GetProperties(ByVal nPropID As Short) As Object
    Public MustOverride Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
    Public MustOverride Function GetSettings() As Byte()
    Public MustOverride Sub SetSettings(ByVal oSettings() As Byte)
    Public MustOverride Function GetTag() As Object
    Public MustOverride Sub SetTag(ByVal oTag As Object)

    Public MustOverride Property GraphScale() As Integer
    Public MustOverride Property Selected() As Boolean
    Public MustOverride ReadOnly Property IsEmpty() As Boolean
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property Type() As enuGraphType

End Class
