' Declares a two-value ScrollDirection (Horizontal 0, Vertical 1), the scrollbar event delegate,
' and the EventArgs type its handlers receive.
Imports System.Runtime.InteropServices

<Guid("CC527C95-564B-48B7-A66C-2450E02FF0C2")> _
Public Enum ScrollDirection
    Horizontal
    Vertical
End Enum

Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)

''' <summary>
''' Arguments of ScrollbarEventHandler.
''' </summary>
Public Class ScrollbarEventArgs
    Inherits EventArgs

End Class
