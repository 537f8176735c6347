Option Strict Off
Option Explicit On

''' <summary>
''' The strategy behind an order.
''' </summary>
Public Class COrderStrategy

End Class
