Option Strict Off
Option Explicit On

''' <summary>
''' Base of the measurement plug-ins, which are made by their ProgID ("Assembly.Class"). A
''' measurement scores one bar of a price series through Transform (its value and, when asked,
''' the value BARS_BACK bars earlier as the ghost), the whole series through TransformAll, and
''' draws itself in its own chart zone through Plot. The base has no parameters, scores nothing
''' and draws nothing.
''' </summary>
Public MustInherit Class CMeasurementBase

    Public Overridable ReadOnly Property DisplayName() As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The measurement's parameters by index. The base holds none: it reads 0 and ignores a set.
    ''' </summary>
    Public Overridable Property Parameter(ByVal nParameter As Short) As Single
        Get
            Return 0
        End Get
        Set(ByVal fValue As Single)
        End Set
    End Property

    Public Overridable ReadOnly Property PositiveThreshold() As Single
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property NegativeThreshold() As Single
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Scores bar lRec of oDP into fValue and, when bCalculateMaxValue is True, the ghost into
    ''' fGhostValue. False when the bar has no score.
    ''' </summary>
    Public Overridable Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Scores every bar of oDP into afValues, one value a bar. False when there is no data.
    ''' </summary>
    Public Overridable Function TransformAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Return False
    End Function

    Public Overridable Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
    End Sub

    ''' <summary>
    ''' The color of line nIndex of the plot; the callers turn it into a Win32 color.
    ''' </summary>
    Public Overridable ReadOnly Property LineColor(Optional ByVal nIndex As Integer = 0) As Color
        Get
            Return Color.Blue
        End Get
    End Property

    Public Overridable ReadOnly Property LineStyle(Optional ByVal nIndex As Integer = 0) As enuLineStyle
        Get
            Return enuLineStyle.enuLineStyleSolid
        End Get
    End Property

    Public Overridable ReadOnly Property LineWidth(Optional ByVal nIndex As Integer = 0) As Short
        Get
            Return 1
        End Get
    End Property

End Class
