' Declares the COM view of one window: read-only bounds and scale area, methods to move, refresh
' and close it, its Short state and id, and whether it is closed.
Imports System.Runtime.InteropServices

<Guid("AFD96216-A6ED-4370-A3E2-545ABA7867C2")> _
Public Interface IWindowInfo

    '***************************************************************************************
    'PROPERTIES
    ReadOnly Property Handle As Integer
    ReadOnly Property Left As Integer
    ReadOnly Property Top As Integer
    ReadOnly Property Width As Integer
    ReadOnly Property Height As Integer
    ReadOnly Property ScaleLeft As Integer
    ReadOnly Property ScaleTop As Integer
    ReadOnly Property ScaleWidth As Integer
    ReadOnly Property ScaleHeight As Integer
    ''' <summary>
    ''' The bounds properties are read-only, so MoveIt is the member here that changes left, top,
    ''' width and height together.
    ''' </summary>
    Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
    Sub Refresh()
    Sub Close()
    Property WindowState() As Short
    Property WindowID() As Short
    '***************************************************************************************
    'PROPERTIES
    ReadOnly Property IsFormClosed() As Boolean

End Interface
