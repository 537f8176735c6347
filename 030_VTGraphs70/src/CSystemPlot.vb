Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' The plot a chart makes for an indicator, a system or one of its own plots (stops, patterns,
''' trade plans): what the plottable plots is drawn on the chart, whose X is the bars' TBO.
''' </summary>
<ComClass(CSystemPlotClassId, CSystemPlotInterfaceId)> _
Public Class CSystemPlot
    Inherits CSystemPlotExBase

    ''' <summary>
    ''' The TBO of the record (a fraction of a record is that fraction of a bar after it); the
    ''' record itself without data.
    ''' </summary>
    Protected Overrides Function RecordX(ByVal fRecord As Single) As Single
        If DP Is Nothing OrElse DP.NumRec = 0 Then Return fRecord
        Dim nRec As Integer = Math.Max(0, Math.Min(DP.NumRec - 1, CInt(Math.Floor(fRecord))))
        Return DP.TBO(nRec) + (fRecord - nRec)
    End Function

End Class
