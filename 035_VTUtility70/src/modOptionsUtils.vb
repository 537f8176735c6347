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
    ''' A short description of an option contract from its symbol: underlying, expiration, strike
    ''' and C or P ("IBM 01/15/27 150 C"); bShort leaves out the underlying. A symbol that is no
    ''' option symbol comes back as it is.
    ''' </summary>
    Public Function OptionContractDescriptionShort(ByVal sOptionSymbol As String, ByVal bShort As Boolean) As String
        Dim bCall As Boolean
        Dim sUnderlyer As String = String.Empty
        Dim dExpiration As Date
        Dim fStrike As Single
        If Not ParseOptionSymbol(sOptionSymbol, bCall, sUnderlyer, dExpiration, fStrike) Then Return sOptionSymbol
        Return If(bShort, String.Empty, sUnderlyer & " ") & dExpiration.ToString("MM/dd/yy") & " " & fStrike.ToString("0.##") & " " & If(bCall, "C", "P")
    End Function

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

    Private Const SEARCH_FIRST_STEP As Single = 0.001F
    Private Const SEARCH_STEPS As Integer = 40
    Private Const SEARCH_PRECISION As Single = 0.000001F

    ''' <summary>
    ''' The price of the underlying at which the position aoPositions is worth fValue on the date of
    ''' record nRec of oDP, searched for outward from the start price: fStartPrice, or the record's
    ''' close when bUseStartPrice is False. bPositive tells whether the position gains as that price
    ''' rises. False when no price gives that value, and fPrice is then left as it was.
    ''' </summary>
    Public Function PositionValueToPrice(ByVal fValue As Single, ByVal aoPositions() As VTBase70.CPositionInfo, ByVal oDP As VTBase70.CNSDPBase, ByVal nRec As Integer, ByVal fStartPrice As Single, ByVal bUseStartPrice As Boolean, ByRef fPrice As Single, Optional ByRef bPositive As Boolean = False) As Boolean
        Dim dDate As Date = oDP.Date(nRec)
        Dim fFrom As Single = If(bUseStartPrice, fStartPrice, oDP.Close(nRec))
        Dim fStep As Single = fFrom * SEARCH_FIRST_STEP
        Dim fUp, fDown, fA, fB, fMid As Single
        Dim dFrom, dUp, dDown, dA, dB, dMid As Double
        Dim bFound As Boolean

        dFrom = CTradeStats.PositionValue(aoPositions, oDP, dDate, fFrom) - fValue
        fUp = fFrom : dUp = dFrom
        fDown = fFrom : dDown = dFrom
        ' Widens the search on both sides of the start price, doubling the step, until the value
        ' is reached or passed between the last two prices of one side (from the start price on
        ' when the start price itself gives it).
        For nStep As Integer = 1 To SEARCH_STEPS
            fA = fUp : dA = dUp
            fUp = fFrom + fStep
            dUp = CTradeStats.PositionValue(aoPositions, oDP, dDate, fUp) - fValue
            If Math.Sign(dUp) <> Math.Sign(dA) Then
                fB = fUp : dB = dUp
                bFound = True
                Exit For
            End If
            If fFrom - fStep > 0 Then
                fA = fDown : dA = dDown
                fDown = fFrom - fStep
                dDown = CTradeStats.PositionValue(aoPositions, oDP, dDate, fDown) - fValue
                If Math.Sign(dDown) <> Math.Sign(dA) Then
                    fB = fDown : dB = dDown
                    bFound = True
                    Exit For
                End If
            End If
            fStep = fStep * 2
        Next nStep

        If Not bFound Then Return False

        ' Halves the interval that holds the value.
        bPositive = (fB > fA) = (dB > dA)
        Do While Math.Abs(fB - fA) > Math.Abs(fFrom) * SEARCH_PRECISION
            fMid = (fA + fB) / 2
            If fMid = fA OrElse fMid = fB Then Exit Do
            dMid = CTradeStats.PositionValue(aoPositions, oDP, dDate, fMid) - fValue
            If dMid = 0 Then
                fA = fMid : fB = fMid
            ElseIf Math.Sign(dMid) = Math.Sign(dA) Then
                fA = fMid : dA = dMid
            Else
                fB = fMid : dB = dMid
            End If
        Loop
        fPrice = (fA + fB) / 2
        Return True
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

    ''' <summary>
    ''' The monthly expiration of the month of dDate: the Saturday after the month's third Friday.
    ''' </summary>
    Public Function MakeMonthThirdSaturday(ByVal dDate As Date) As Date
        Dim dFirst As New Date(dDate.Year, dDate.Month, 1)

        Return dFirst.AddDays((DayOfWeek.Friday - dFirst.DayOfWeek + 7) Mod 7 + 15)
    End Function

    ''' <summary>
    ''' The option symbol of a contract, in the form ParseOptionSymbol reads.
    ''' </summary>
    Public Function MakeOptionSymbol(ByVal sUnderlyer As String, ByVal dExpiration As Date, ByVal bCall As Boolean, ByVal fStrike As Single) As String
        Return sUnderlyer & dExpiration.ToString("yyMMdd", CultureInfo.InvariantCulture) & If(bCall, "C", "P") & CLng(fStrike * 1000.0#).ToString("00000000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The distance between listed strikes at a price: 2.5 below 25, 5 below 200, 10 above.
    ''' </summary>
    Public Function StrikeInterval(ByVal fPrice As Single) As Single
        If fPrice < 25 Then Return 2.5F
        If fPrice < 200 Then Return 5.0F
        Return 10.0F
    End Function

    ''' <summary>
    ''' The implied volatility of an option series from a day's volatility parameters: the day's
    ''' volatility (fIVC), or its average (fIVAvg) when there is none; 0 for an expired series.
    ''' The vendor's price and open-interest adjustments (fIVA, fIVB, fIVD, fIVE) are not applied.
    ''' </summary>
    Public Function ImpliedVolatility(ByVal bCall As Boolean, ByVal fStrike As Single, ByVal nNumDaysToExp As Integer, ByVal fStockPrice As Single, _
                                      ByVal fIVA As Single, ByVal fIVB As Single, ByVal fIVC As Single, ByVal fIVD As Single, ByVal fIVE As Single, ByVal fIVAvg As Single) As Single
        If nNumDaysToExp <= 0 Then Return 0
        If fIVC > 0 Then Return fIVC
        Return fIVAvg
    End Function

    ''' <summary>
    ''' Black-Scholes delta, gamma and theta (the change of value in a day) of an option on dDate; they
    ''' are left as they were when the option has no time, volatility or price.
    ''' </summary>
    Public Sub OptionCalculateDeltaGammaTheta(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrike As Single, ByVal fInterestRate As Single, ByVal fVolatility As Single, _
                                              ByVal dDate As Date, ByVal dExpiration As Date, ByRef fDelta As Single, ByRef fGamma As Single, ByRef fTheta As Single)
        Dim dTime, dD1, dD2, dDensity, dCarry As Double

        dTime = dExpiration.Date.Subtract(dDate.Date).TotalDays / DAYS_PER_YEAR
        If dTime <= 0 OrElse fVolatility <= 0 OrElse fStockPrice <= 0 OrElse fStrike <= 0 Then Exit Sub

        dD1 = (Math.Log(fStockPrice / fStrike) + (fInterestRate + fVolatility * fVolatility / 2.0#) * dTime) / (fVolatility * Math.Sqrt(dTime))
        dD2 = dD1 - fVolatility * Math.Sqrt(dTime)
        dDensity = Math.Exp(-dD1 * dD1 / 2.0#) / Math.Sqrt(2.0# * Math.PI)
        dCarry = fInterestRate * fStrike * Math.Exp(-fInterestRate * dTime)

        fGamma = CSng(dDensity / (fStockPrice * fVolatility * Math.Sqrt(dTime)))
        If bCall Then
            fDelta = CSng(NormalDistribution(dD1))
            fTheta = CSng((-fStockPrice * dDensity * fVolatility / (2.0# * Math.Sqrt(dTime)) - dCarry * NormalDistribution(dD2)) / DAYS_PER_YEAR)
        Else
            fDelta = CSng(NormalDistribution(dD1) - 1.0#)
            fTheta = CSng((-fStockPrice * dDensity * fVolatility / (2.0# * Math.Sqrt(dTime)) + dCarry * NormalDistribution(-dD2)) / DAYS_PER_YEAR)
        End If
    End Sub

    ''' <summary>
    ''' Makes oContract the contract listed on dDate: the first monthly expiration more than
    ''' nOffsetToCurrentExpDate days away, then nMonthIncrement months on, and the strike next to
    ''' fStockPrice on the side bITM asks for, moved nITMOTMInMoney strikes into the money. False
    ''' when there is no such strike.
    ''' </summary>
    Public Function BuildHistoricalContract(ByVal bCall As Boolean, ByVal bITM As Boolean, ByVal nOffsetToCurrentExpDate As Integer, ByVal nITMOTMInMoney As Integer, _
                                            ByVal nMonthIncrement As Integer, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyer As String, _
                                            ByVal oContract As VTBase70.IOptionContract) As Boolean
        Dim fInterval As Single = StrikeInterval(fStockPrice)
        Dim fStrike As Single
        Dim dExpiration As Date = MakeMonthThirdSaturday(dDate)

        If fStockPrice <= 0 Then Return False
        fStrike = CSng(If(bCall = bITM, Math.Floor(fStockPrice / fInterval), Math.Ceiling(fStockPrice / fInterval)) * fInterval)
        fStrike += If(bCall, -1, 1) * nITMOTMInMoney * fInterval
        If fStrike <= 0 Then Return False

        Do While dExpiration.Subtract(dDate.Date).TotalDays <= nOffsetToCurrentExpDate
            dExpiration = MakeMonthThirdSaturday(dExpiration.AddMonths(1))
        Loop
        dExpiration = MakeMonthThirdSaturday(dExpiration.AddMonths(nMonthIncrement))

        oContract.Contract = New VTBase70.COption With {.Call = bCall, .StrikePrice = fStrike, .ExpirationDate = dExpiration, .UnderlyingSymbol = sUnderlyer, _
                                                        .Symbol = MakeOptionSymbol(sUnderlyer, dExpiration, bCall, fStrike), .Unit = 100}
        Return True
    End Function

    ''' <summary>
    ''' The generic plan settings that name oContract on record nRec of oDP, the reverse of
    ''' BuildHistoricalContract with no roll: bITM, the strikes nOffset from the one next to the
    ''' record's close (by StrikeInterval) and the months nExpiration after the first monthly
    ''' expiration following the record's date. False for no contract, or one that is no whole number
    ''' of strikes from there or expires before that first expiration.
    ''' </summary>
    Public Function GetGenericTradePlanSettings(ByVal oContract As VTBase70.IOption, ByVal oDP As VTBase70.CNSDPBase, ByVal nRec As Integer, ByRef bITM As Boolean, ByRef nExpiration As Integer, ByRef nOffset As Integer) As Boolean
        Dim fStockPrice As Single
        Dim fInterval As Single
        Dim fBase As Single
        Dim dFirst As Date
        Dim fSteps As Double
        Dim nMonths As Integer

        If oContract Is Nothing OrElse oDP Is Nothing OrElse nRec < 0 Then Return False
        fStockPrice = oDP.Close(nRec)
        If fStockPrice <= 0 Then Return False
        fInterval = StrikeInterval(fStockPrice)

        ' A call below the price and a put above it are in the money; the base strike is the one
        ' BuildHistoricalContract starts from on that side.
        bITM = If(oContract.Call, oContract.StrikePrice <= fStockPrice, oContract.StrikePrice >= fStockPrice)
        If oContract.Call = bITM Then
            fBase = CSng(Math.Floor(fStockPrice / fInterval) * fInterval)
        Else
            fBase = CSng(Math.Ceiling(fStockPrice / fInterval) * fInterval)
        End If
        fSteps = Math.Abs(oContract.StrikePrice - fBase) / fInterval
        If Math.Abs(fSteps - Math.Round(fSteps)) > 0.001 Then Return False

        dFirst = MakeMonthThirdSaturday(oDP.Date(nRec))
        If dFirst.Subtract(oDP.Date(nRec).Date).TotalDays <= 0 Then dFirst = MakeMonthThirdSaturday(dFirst.AddMonths(1))
        nMonths = (oContract.ExpirationDate.Year - dFirst.Year) * 12 + oContract.ExpirationDate.Month - dFirst.Month
        If nMonths < 0 Then Return False

        nOffset = CInt(Math.Round(fSteps))
        nExpiration = nMonths
        Return True
    End Function

End Module
