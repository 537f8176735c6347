Option Strict Off
Option Explicit On

''' <summary>
''' An order of a trade plan's step nStep, as the margin calculation takes it.
''' </summary>
Public Class COrderTradePlan
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public oTradeOnSymbolX As CSymbolX
    Public fCurrentPrice As Single
    Public fPrice As Single
    Public fQuantity As Single
    Public fUnderlyerPrice As Single
    Public dMargin As Double
    Public nStep As Integer
End Class
