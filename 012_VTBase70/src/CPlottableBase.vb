Option Strict On
Option Explicit On

''' <summary>
''' Base of everything that a chart plots from a price series.
''' </summary>
Public MustInherit Class CPlottableBase

End Class
