' Plottable item whose derived classes fill a Single array from a data provider and indicators.
Option Strict On
Option Explicit On

Public MustInherit Class CFloatFunctionBase
    Inherits CPlottableBase

    Public MustOverride Function GetFloatData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afData() As Single) As Boolean

End Class
