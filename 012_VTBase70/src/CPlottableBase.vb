Option Strict On
Option Explicit On

''' <summary>
''' Base of everything that a chart plots from a price series.
''' It keeps the plottable's settings: its parameters, indexed from 0 to NumParameters - 1, and
''' the color, style and width of its lines. Setting NumParameters sizes the parameter arrays and
''' keeps the values already set; a new parameter is a Float of value 0.
''' </summary>
Public MustInherit Class CPlottableBase

    Protected mafParamValue() As Single
    Protected masParamValueString() As String
    Protected manParamType() As enuParamType
    Protected manLineColor() As Integer
    Protected manLineStyle() As enuLineStyle
    Protected manLineWidth() As Short

    Public Property NumParameters() As Integer
        Get
            If mafParamValue Is Nothing Then Return 0
            Return mafParamValue.Length
        End Get
        Set(ByVal Value As Integer)
            ReDim Preserve mafParamValue(Value - 1)
            ReDim Preserve masParamValueString(Value - 1)
            ReDim Preserve manParamType(Value - 1)
        End Set
    End Property

    Public Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamValue(nIndex)
        End Get
        Set(ByVal Value As Single)
            mafParamValue(nIndex) = Value
        End Set
    End Property

    Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
        Get
            Return manParamType(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' The value of a String parameter, or the name of an Enum parameter's value.
    ''' </summary>
    Public Property ParameterValueString(ByVal nIndex As Integer) As String
        Get
            Return masParamValueString(nIndex)
        End Get
        Set(ByVal Value As String)
            masParamValueString(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets an Enum parameter by the name of its value. The base keeps the name as the
    ''' parameter's string; a plottable with Enum parameters overrides this to set the value too.
    ''' </summary>
    Public Overridable WriteOnly Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Set(ByVal Value As String)
            masParamValueString(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' The lines whose color, style and width are set.
    ''' </summary>
    Public ReadOnly Property NumLines() As Integer
        Get
            If manLineColor Is Nothing Then Return 0
            Return manLineColor.Length
        End Get
    End Property

    ''' <summary>
    ''' Sets the color, style and width of line nIndex (from 0); lines before it that are not set
    ''' yet are added as solid lines of width 1.
    ''' </summary>
    Public Sub SetLine(ByVal nIndex As Integer, ByVal nColor As Integer, ByVal nStyle As enuLineStyle, ByVal nWidth As Short)
        Dim nOld As Integer = NumLines

        If nIndex >= nOld Then
            ReDim Preserve manLineColor(nIndex)
            ReDim Preserve manLineStyle(nIndex)
            ReDim Preserve manLineWidth(nIndex)
            For j As Integer = nOld To nIndex
                manLineWidth(j) = 1
            Next j
        End If
        manLineColor(nIndex) = nColor
        manLineStyle(nIndex) = nStyle
        manLineWidth(nIndex) = nWidth
    End Sub

    ''' <summary>
    ''' True when the parameters can be used; otherwise False, with the reason in
    ''' sErrorDescription. The base accepts any values.
    ''' </summary>
    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

End Class
