Imports System

''' <summary>
''' The vendors' symbol conventions the trade plans need: a forex symbol is its pair, "EUR/USD"
''' or "EURUSD" (two three-letter currency codes), optionally followed by ".contributor" and
''' ".rate code" (the Spot/Forward code), e.g. "EUR/USD.ECB.SPOT".
''' </summary>
Friend Class CVendorUtils
    Implements IDisposable

    Private Const CURRENCY_CODE_LENGTH As Integer = 3

    ''' <summary>
    ''' Splits a forex symbol into its currencies, contributor and rate code; the last two are
    ''' empty when the symbol names none. False when the symbol holds no currency pair.
    ''' </summary>
    Friend Function ParseForexSymbol(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sQuoteSymbol As String,
                                     ByRef sContributor As String, ByRef sRateCode As String) As Boolean
        Dim asParts() As String
        Dim sPair As String

        If String.IsNullOrEmpty(sSymbol) Then Return False
        asParts = sSymbol.Trim().Split("."c)
        If asParts.Length > 3 Then Return False

        sPair = asParts(0).Replace("/", "")
        If sPair.Length <> 2 * CURRENCY_CODE_LENGTH OrElse Not sPair.All(AddressOf Char.IsLetter) Then Return False
        If asParts(0).Contains("/") AndAlso asParts(0).IndexOf("/"c) <> CURRENCY_CODE_LENGTH Then Return False

        sBaseSymbol = sPair.Substring(0, CURRENCY_CODE_LENGTH).ToUpperInvariant()
        sQuoteSymbol = sPair.Substring(CURRENCY_CODE_LENGTH).ToUpperInvariant()
        sContributor = If(asParts.Length > 1, asParts(1), String.Empty)
        sRateCode = If(asParts.Length > 2, asParts(2), String.Empty)
        Return True
    End Function

    ''' <summary>
    ''' Nothing is held open; kept for the manager's Dispose.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
