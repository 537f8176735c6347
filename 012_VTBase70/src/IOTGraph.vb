''' <summary>
''' Defines one drawable chart item bound to an IOTPicture, an IOTGraphManager and an IOTDP.
''' Initialize attaches it, Terminate ends it, and Draw paints records nStartRec to nEndRec into the
''' rectangle given by Ori_X, Ori_Y, Width and Height. The mouse, key and delete members receive
''' input and return Booleans. The rectangle is passed again on most calls. Settings, properties and
''' tags are exchanged as Object.
''' </summary>
<System.Runtime.InteropServices.Guid("2C64D48D-764B-46B8-BF30-6FC92BAC3BE2")> Public Interface IOTGraph

    Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP)
    Sub Terminate()
    Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

    ''' <summary>
    ''' Each mouse handler receives the pointer position together with the drawing rectangle, so it
    ''' can test hits against the current layout.
    ''' </summary>
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    ''' <summary>
    ''' Receives the origin but no width or height, and takes a Short key value rather than
    ''' enuKeyMasks.
    ''' </summary>
    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean
    Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function DoSettings(ByVal oParent As Object) As Boolean
    Sub Refresh()
    ''' <summary>
    ''' Callers that use named arguments must write the last parameter as fYy, as declared.
    ''' </summary>
    Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean
    ''' <summary>
    ''' Values are exchanged as Object keyed by a Short id, so callers must convert the result to
    ''' the type they expect.
    ''' </summary>
    Function GetProperties(ByVal nPropId As Short) As Object
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)

    ReadOnly Property Type() As enuGraphType
    Property GraphScale() As Integer
    ReadOnly Property Dirty() As Boolean
    Property Selected() As Boolean
    ''' <summary>
    ''' DataObject is writable while PictureObject is read-only, so this interface allows swapping
    ''' the data series after Initialize but not the picture.
    ''' </summary>
    Property DataObject() As IOTDP
    ReadOnly Property PictureObject() As IOTPicture

    Function GetSettings() As Object
    Sub SetSettings(ByVal oValue As Object)
    ReadOnly Property IsEmpty() As Boolean
    Function GetTag() As Object
    Sub SetTag(ByVal oValue As Object)
    ReadOnly Property Name() As String
    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

End Interface
