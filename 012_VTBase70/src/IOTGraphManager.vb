''' <summary>
''' Manages the graphs on one picture. It adds IOTGraph items to a chart zone, deletes them, creates
''' and deletes system plots, exposes the selected graph and the graph mode, and receives keyboard
''' and mouse input. Its input members take only a point, without the rectangle that IOTGraph's
''' versions receive.
''' </summary>
<System.Runtime.InteropServices.Guid("6D7E52AF-FC92-4FF3-8178-D262F82CA167")> Public Interface IOTGraphManager

    Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone)
    ''' <summary>
    ''' oGraph is a ByRef Object, so DeleteGraph can reset the caller's variable, for example to
    ''' Nothing.
    ''' </summary>
    Sub DeleteGraph(ByRef oGraph As Object)
    ''' <summary>
    ''' Returns an IOTSystemPlotEx, the same type that DeleteSystemPlot takes back to release it.
    ''' </summary>
    Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx
    Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx)

    ReadOnly Property SelectedGraph() As IOTGraph
    ReadOnly Property OTPicture() As IOTPicture
    Property GraphMode() As enuPCDGraphMode

    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
End Interface
