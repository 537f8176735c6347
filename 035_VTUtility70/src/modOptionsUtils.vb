Option Strict Off
Option Explicit On

Imports System.Globalization

''' <summary>
''' Option symbols and option prices. An option symbol is written as the underlying, the
''' expiration as yymmdd, C or P, and the strike times 1000 in eight digits, e.g.
''' "IBM   250117C00150000" (the underlying may be padded with blanks or not).
''' Prices use the Black-Scholes model; rates and volatilities are fractions (0.05 is 5%).
''' </summary>
Public Module modOptionsUtils

    Private Const OPTION_SUFFIX_LENGTH As Integer = 15
    Private Const DAYS_PER_YEAR As Double = 365.0#

    ''' <summary>
    ''' Splits an option symbol into call or put, underlying, expiration and strike; False when
    ''' sOptionSymbol is not an option symbol, and the outputs are then left as they were.
    ''' </summary>
    Public Function ParseOptionSymbol(ByVal sOptionSymbol As String, ByRef bCall As Boolean, ByRef sUnderlyer As String, ByRef dExpiration As Date, ByRef fStrike As Single) As Boolean
        Dim sSymbol As String
        Dim sSuffix As String
        Dim dDate As Date
        Dim nStrike As Long

        If sOptionSymbol Is Nothing Then Return False
        sSymbol = sOptionSymbol.Trim
        If sSymbol.Length <= OPTION_SUFFIX_LENGTH Then Return False

        sSuffix = sSymbol.Substring(sSymbol.Length - OPTION_SUFFIX_LENGTH)
        If Not Date.TryParseExact(sSuffix.Substring(0, 6), "yyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then Return False
        If Not (sSuffix.Chars(6) = "C"c OrElse sSuffix.Chars(6) = "P"c) Then Return False
        If Not Long.TryParse(sSuffix.Substring(7), NumberStyles.None, CultureInfo.InvariantCulture, nStrike) Then Return False

        bCall = (sSuffix.Chars(6) = "C"c)
        sUnderlyer = sSymbol.Substring(0, sSymbol.Length - OPTION_SUFFIX_LENGTH).Trim
        dExpiration = dDate
        fStrike = CSng(nStrike / 1000.0#)
        Return True
    End Function

    ''' <summary>
    ''' The value of an option on dDate, nNumDaysToExp days before it expires; False when no
    ''' value can be given (no volatility, no time left, no price).
    ''' </summary>
    Public Function CalculateOptionValue(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrike As Single, ByVal fInterestRate As Single, ByVal fVolatility As Single, ByVal nNumDaysToExp As Integer, ByRef fOptionPrice As Single) As Boolean
        Dim dTime, dD1, dD2, dDiscount As Double

        If fStockPrice <= 0 OrElse fStrike <= 0 Then Return False
        If nNumDaysToExp <= 0 Then
            ' At expiration only the intrinsic value is left.
            fOptionPrice = CSng(Math.Max(0.0#, If(bCall, fStockPrice - fStrike, fStrike - fStockPrice)))
            Return True
        End If
        If fVolatility <= 0 Then Return False

        dTime = nNumDaysToExp / DAYS_PER_YEAR
        dD1 = (Math.Log(fStockPrice / fStrike) + (fInterestRate + fVolatility * fVolatility / 2.0#) * dTime) / (fVolatility * Math.Sqrt(dTime))
        dD2 = dD1 - fVolatility * Math.Sqrt(dTime)
        dDiscount = fStrike * Math.Exp(-fInterestRate * dTime)

        If bCall Then
            fOptionPrice = CSng(fStockPrice * NormalDistribution(dD1) - dDiscount * NormalDistribution(dD2))
        Else
            fOptionPrice = CSng(dDiscount * NormalDistribution(-dD2) - fStockPrice * NormalDistribution(-dD1))
        End If
        Return True
    End Function

    Public Function CalculateOptionValue(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrike As Single, ByVal fInterestRate As Single, ByVal fVolatility As Single, ByVal dDate As Date, ByVal dExpiration As Date, ByRef fOptionPrice As Single) As Boolean
        Return CalculateOptionValue(bCall, fStockPrice, fStrike, fInterestRate, fVolatility, CInt(dExpiration.Date.Subtract(dDate.Date).TotalDays), fOptionPrice)
    End Function

    ''' <summary>
    ''' The standard normal distribution function (Abramowitz and Stegun 26.2.17).
    ''' </summary>
    Private Function NormalDistribution(ByVal dX As Double) As Double
        Dim dK As Double = 1.0# / (1.0# + 0.2316419 * Math.Abs(dX))
        Dim dPoly As Double = dK * (0.31938153 + dK * (-0.356563782 + dK * (1.781477937 + dK * (-1.821255978 + dK * 1.330274429))))
        Dim dTail As Double = Math.Exp(-dX * dX / 2.0#) / Math.Sqrt(2.0# * Math.PI) * dPoly

        If dX >= 0 Then Return 1.0# - dTail
        Return dTail
    End Function

End Module
