Option Strict Off
Option Explicit On

''' <summary>
''' The plots of a chart template, in the order they are drawn.
''' </summary>
<ComClass(CPlotTemplateCollectionCoreClassId, CPlotTemplateCollectionCoreInterfaceId)> _
Public Class CPlotTemplateCollectionCore
    Implements IDisposable

    Private ReadOnly mcolPlots As New Generic.List(Of CPlotTemplate)

    Public ReadOnly Property Count() As Integer
        Get
            Return mcolPlots.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CPlotTemplate
        Get
            Return mcolPlots(nIndex)
        End Get
    End Property

    Public Sub Add(ByVal oPlot As CPlotTemplate)
        mcolPlots.Add(oPlot)
    End Sub

    Public Sub Clear()
        mcolPlots.Clear()
    End Sub

    ''' <summary>
    ''' Lets go of the plots; the plottables stay with the template that holds them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mcolPlots.Clear()
    End Sub

End Class
