Option Strict Off
Option Explicit On

''' <summary>
''' The licence check of the process library. No licence can be registered here, so every
''' module it asks about is refused: real-time data counts as not authorized.
''' </summary>
Friend Class CSecurity

    Public ReadOnly Property AuthorizedRT() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

''' <summary>
''' The graphical objects (drawing tools) of the charts, kept per symbol by the charts
''' themselves; nothing of the process library reads it yet.
''' </summary>
Public Class CGraphicalObjects
End Class
