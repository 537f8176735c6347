Option Strict Off
Option Explicit On

''' <summary>
''' The chart's constants.
''' </summary>
Public Module modConstants

    ''' <summary>
    ''' The highest and the lowest Single: a plot value beyond them is no value and is not drawn.
    ''' </summary>
    Public Const FLT_CEIL As Single = Single.MaxValue
    Public Const FLT_FLOOR As Single = Single.MinValue

    ''' <summary>
    ''' A text-format flag: the text is drawn whole, not clipped to its chart area.
    ''' </summary>
    Public Const TEXTURESIZE As Integer = 256

    ''' <summary>
    ''' The settings section of the drawing tools' default settings, one blob a graph type.
    ''' </summary>
    Public Const INI_SECT_DEF_GRAPH_SETTINGS As String = "Default Graph Settings"

End Module
