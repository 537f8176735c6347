Option Strict Off
Option Explicit On

''' <summary>
''' Base of the graphs that a graph manager draws on a chart.
''' </summary>
Public MustInherit Class CGraphBase

End Class
