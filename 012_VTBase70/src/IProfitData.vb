' Contract for per-symbol profit inputs such as currency, margin, exchange rate, price factor,
' leverage, pip and spread. Margin and ExchangeRate have no setter here. The only members that
' accept such values are the methods taking margin or exchange-rate arguments, keyed by record
' number or by date.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed GUID is the COM identity of this interface, so changing it breaks existing COM clients
''' bound to it.
''' </summary>
<Guid("E40F8D17-72CD-4AE5-92E6-F880032F57C3")>
Public Interface IProfitData

    Property CurrencyIndicator() As enuGlobalCurrencyIndicator
    Property DefaultMargin() As Double
    Property DefaultExchangeRate() As Double
    Property PriceFactor() As Double
    ReadOnly Property PriceAdjustment() As Single
    Property Leverage() As Double
    Property Pip() As Double
    Property Spread() As Double
    Property SymbolType() As enuSymbolType

    ReadOnly Property Margin() As Double
    ReadOnly Property ExchangeRate() As Double

    Function IsValid() As Boolean
    ReadOnly Property IsMarginValid() As Boolean

    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)

    'Actions
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Sub CalculateAdjustments(ByVal fClose As Single)

End Interface
