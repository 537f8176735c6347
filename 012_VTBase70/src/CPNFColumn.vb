Option Strict Off
Option Explicit On

''' <summary>
''' A column of a point-and-figure chart.
''' </summary>
Public Class CPNFColumn
    Public bRising As Boolean           'True for a column of Xs, False for Os
    Public fTop As Single               'Price of the highest box
    Public fBottom As Single            'Price of the lowest box
    Public nStartRec As Integer         'Record that began the column
    Public nEndRec As Integer           'Last record of the column
    Public nFirstBox As Integer         'Index of the column's first box in the boxes
    Public nNumBoxes As Integer
End Class
