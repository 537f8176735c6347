Option Strict Off
Option Explicit On

''' <summary>
''' A column of a point-and-figure chart.
''' </summary>
Public Class CPNFColumn

End Class
