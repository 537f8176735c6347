Option Strict Off
Option Explicit On

''' <summary>
''' A box of a point-and-figure column.
''' </summary>
Public Class CPNFBox
    Public fPrice As Single             'Price of the box
    Public nColumn As Integer           'Index of its column
    Public nRec As Integer              'Record that filled it
End Class
