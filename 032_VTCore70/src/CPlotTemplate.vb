Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' One plot of a chart template: the plottable's ProgID, the kind of plot, the chart zone it is
''' drawn in and its parameters, with the plottable itself once one is made.
''' </summary>
Public Class CPlotTemplate

    Public Property ProgID() As String
    Public Property Type() As enuPlotType
    Public Property PlotArea() As enuPCDChartZone
    Public Property Parameters() As Single() = New Single() {}
    Public Property Plottable() As INSPlottable

    Public Function Clone() As CPlotTemplate
        Return CType(MemberwiseClone(), CPlotTemplate)
    End Function

End Class
