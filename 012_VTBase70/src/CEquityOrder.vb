Option Strict Off
Option Explicit On

''' <summary>
''' An order on an equity, as the margin and commission calculations take it. oTradeOnSymbolX,
''' when set, names the instrument the order trades in place of sSymbol and its fields.
''' </summary>
Public Class CEquityOrder
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public oTradeOnSymbolX As CSymbolX
    Public fCurrentPrice As Single
    Public fQuantity As Single
    Public fUnderlyerPrice As Single
    Public dMargin As Double
    Public dPriceFactor As Double
    Public dDate As Date
    Public nADV As Integer
End Class
