Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' What a symbol's trades are worth: its price factor, margin, leverage, pip, spread and
''' currency, taken from the symbol, and the margin and exchange rate computed on its bars.
''' </summary>
Public Class CProfitData
    Implements IProfitData

    ''' <summary>
    ''' Holds a symbol's trading specifications and derives the per-unit margin and exchange rate
    ''' from them. SetProfitData copies the specifications from an INSSymbol and keeps the DP whose
    ''' closes SetMargin prices. Calculate, called directly or through SetMargin, sets Margin and
    ''' ExchangeRate, and CalculateAdjustments sets PriceAdjustment from the typical price. The
    ''' properties let callers override each specification afterwards, and SetCalculatedFields
    ''' overwrites both calculated values at once.
    ''' </summary>
    Private mnCurrencyIndicator As enuGlobalCurrencyIndicator
    Private mdDefaultMargin As Double
    ''' <summary>
    ''' Rate, price factor and leverage start at 1. Before SetProfitData, a calculation therefore
    ''' multiplies and divides by 1, and IsValid is True.
    ''' </summary>
    Private mdDefaultExchangeRate As Double = 1
    Private mdPriceFactor As Double = 1
    Private mfPriceAdjustment As Single
    Private mdLeverage As Double = 1
    Private mdPip As Double
    Private mdSpread As Double
    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' Stays 0, and IsMarginValid False, until a calculation or SetCalculatedFields gives a
    ''' positive value.
    ''' </summary>
    Private mdMargin As Double
    Private mdExchangeRate As Double = 1
    Private mfTypicalPrice As Single
    Private moDP As IOTDP

    ''' <summary>
    ''' Takes the symbol's specifications and the DP whose bars price the margin.
    ''' </summary>
    Public Sub SetProfitData(ByVal oSymbol As INSSymbol, ByVal oDP As IOTDP)
        ' The DP is kept even when oSymbol is Nothing; every specification then keeps its earlier
        ' value.
        moDP = oDP
        If oSymbol Is Nothing Then Exit Sub
        mnCurrencyIndicator = oSymbol.GlobalCurrencyIndicator
        mdDefaultMargin = oSymbol.Margin
        mdDefaultExchangeRate = oSymbol.CurrencyRate
        ' The symbol's rate is taken as given and also becomes the current rate until the next
        ' calculation.
        mdExchangeRate = mdDefaultExchangeRate
        ' Factor and leverage change only for positive values, so SetProfitData alone never sets
        ' them to zero or below.
        If oSymbol.PriceFactor > 0 Then mdPriceFactor = oSymbol.PriceFactor
        If oSymbol.Leverage > 0 Then mdLeverage = oSymbol.Leverage
        mdPip = oSymbol.Pip
        mdSpread = oSymbol.Spread
        mnSymbolType = oSymbol.SymbolType
        mfTypicalPrice = oSymbol.TypicalPrice
    End Sub

    ''' <summary>
    ''' The factor that brings fClose to the typical price, 0 when either is not known.
    ''' </summary>
    Public Function CalculatePriceAdjustment(ByVal fTypicalPrice As Single, ByVal fClose As Single) As Single
        ' Example: typical price 50 and close 25 give 2. A zero or negative value for either gives
        ' 0 instead of a division.
        If fTypicalPrice <= 0 OrElse fClose <= 0 Then Return 0
        Return fTypicalPrice / fClose
    End Function

    Public Property CurrencyIndicator() As enuGlobalCurrencyIndicator Implements IProfitData.CurrencyIndicator
        Get
            Return mnCurrencyIndicator
        End Get
        Set(ByVal Value As enuGlobalCurrencyIndicator)
            mnCurrencyIndicator = Value
        End Set
    End Property

    Public Property DefaultMargin() As Double Implements IProfitData.DefaultMargin
        Get
            Return mdDefaultMargin
        End Get
        Set(ByVal Value As Double)
            mdDefaultMargin = Value
        End Set
    End Property

    Public Property DefaultExchangeRate() As Double Implements IProfitData.DefaultExchangeRate
        Get
            Return mdDefaultExchangeRate
        End Get
        Set(ByVal Value As Double)
            mdDefaultExchangeRate = Value
        End Set
    End Property

    Public Property PriceFactor() As Double Implements IProfitData.PriceFactor
        Get
            Return mdPriceFactor
        End Get
        Set(ByVal Value As Double)
            mdPriceFactor = Value
        End Set
    End Property

    Public ReadOnly Property PriceAdjustment() As Single Implements IProfitData.PriceAdjustment
        Get
            Return mfPriceAdjustment
        End Get
    End Property

    Public Property Leverage() As Double Implements IProfitData.Leverage
        Get
            Return mdLeverage
        End Get
        Set(ByVal Value As Double)
            mdLeverage = Value
        End Set
    End Property

    Public Property Pip() As Double Implements IProfitData.Pip
        Get
            Return mdPip
        End Get
        Set(ByVal Value As Double)
            mdPip = Value
        End Set
    End Property

    Public Property Spread() As Double Implements IProfitData.Spread
        Get
            Return mdSpread
        End Get
        Set(ByVal Value As Double)
            mdSpread = Value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType Implements IProfitData.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Public ReadOnly Property Margin() As Double Implements IProfitData.Margin
        Get
            Return mdMargin
        End Get
    End Property

    Public ReadOnly Property ExchangeRate() As Double Implements IProfitData.ExchangeRate
        Get
            Return mdExchangeRate
        End Get
    End Property

    Public Function IsValid() As Boolean Implements IProfitData.IsValid
        ' Both values can only fall to zero or below through their property setters, since
        ' SetProfitData takes only positive ones.
        Return mdPriceFactor > 0 AndAlso mdLeverage > 0
    End Function

    Public ReadOnly Property IsMarginValid() As Boolean Implements IProfitData.IsMarginValid
        Get
            Return mdMargin > 0
        End Get
    End Property

    Public Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double) Implements IProfitData.SetCalculatedFields
        mdMargin = dMargin
        mdExchangeRate = dExchangeRate
    End Sub

    ''' <summary>
    ''' The margin of one unit at dMarginPrice (the symbol's own margin when it has one) and the
    ''' exchange rate (the default one when dExchangeRatePrice is not given).
    ''' </summary>
    Public Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double) Implements IProfitData.Calculate
        ' A rate price of zero or below falls back to the default rate.
        mdExchangeRate = If(dExchangeRatePrice > 0, dExchangeRatePrice, mdDefaultExchangeRate)
        ' The symbol's own margin, when positive, replaces the price-based one, and either is
        ' converted by the rate. Example: price 100, factor 50, leverage 10 and rate 1.2 give 100
        ' × 50 / 10 × 1.2 = 600.
        mdMargin = If(mdDefaultMargin > 0, mdDefaultMargin, dMarginPrice * mdPriceFactor / mdLeverage) * mdExchangeRate
    End Sub

    Public Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetMargin
        ' A missing DP or a record outside 0 to NumRec-1 returns False and leaves margin and rate
        ' unchanged.
        If moDP Is Nothing OrElse nRecord < 0 OrElse nRecord >= moDP.NumRec Then Return False
        ' The margin is priced at that bar's close. dExchangeRate goes in as the rate price, so
        ' zero or below means the default rate.
        Calculate(nRecord, moDP.Close(nRecord), -1, dExchangeRate)
        Return True
    End Function

    Public Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetMargin
        If moDP Is Nothing Then Return False
        ' The record found for the date goes through the same range check, so an index outside the
        ' bars returns False.
        Return SetMargin(moDP.FindRecordByDate(dDate), dExchangeRate)
    End Function

    Public Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetExchangeRate
        ' A rate of zero or below is refused, and the current rate is kept.
        If dExchangeRate <= 0 Then Return False
        mdExchangeRate = dExchangeRate
        Return True
    End Function

    Public Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetExchangeRate
        ' The date chooses no record; the rate is checked and set exactly as in the record form.
        Return SetExchangeRate(-1, dExchangeRate)
    End Function

    Public Sub CalculateAdjustments(ByVal fClose As Single) Implements IProfitData.CalculateAdjustments
        ' Uses the typical price taken by SetProfitData. The result is 0 when either price is not
        ' positive.
        mfPriceAdjustment = CalculatePriceAdjustment(mfTypicalPrice, fClose)
    End Sub

End Class
