Option Strict Off
Option Explicit On

''' <summary>
''' The strategy behind an order.
''' </summary>
Public Class COrderStrategy
    ''' <summary>
    ''' The record of the signal the order entered on.
    ''' </summary>
    Public nSigEntryRec As Integer
End Class
