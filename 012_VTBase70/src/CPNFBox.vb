Option Strict Off
Option Explicit On

''' <summary>
''' A box of a point-and-figure column.
''' </summary>
Public Class CPNFBox

End Class
