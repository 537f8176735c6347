Option Strict Off
Option Explicit On

''' <summary>
''' An order on an equity, as the margin and commission calculations take it.
''' </summary>
Public Class CEquityOrder

End Class
