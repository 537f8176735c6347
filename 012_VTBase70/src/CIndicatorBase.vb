Option Strict Off
Option Explicit On

''' <summary>
''' Base of the indicator plug-ins, which are made by their ProgID ("Assembly.Class", see
''' gdelCreatePlottable). An indicator draws itself through Plot and hands its values to entry
''' filters and the script language through GetEntryFilterData. The base draws nothing and
''' gives no data.
''' </summary>
Public MustInherit Class CIndicatorBase
    Inherits CPlottableBase

    Public Overridable Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
    End Sub

    ''' <summary>
    ''' Fills the long and the short filter arrays, one value a bar of oDP; bSeperateArrays is
    ''' False when both name the same array. False when there is no data.
    ''' </summary>
    Public Overridable Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Return False
    End Function

End Class
