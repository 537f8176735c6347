Option Strict On
Option Explicit On

''' <summary>
''' Which view of a TypeQuote is meaningful and stored: the close only, OHLC and volume, the
''' optionable's statistics (interest rate and IV parameters) or an option's quote. Two bytes, the
''' room TypeQuote leaves it before fOpen.
''' </summary>
Public Enum enuPriceType As Short
    enuClose
    enuOHLC
    enuOptionableStats
    enuOptionQuote
End Enum

''' <summary>
''' The prices of a quote that TypeQuote's checks found wrong.
''' </summary>
<Flags()> _
Public Enum enuPriceMask
    enuNone = 0
    enuOpen = 1
    enuHigh = 2
    enuLow = 4
    enuClose = 8
End Enum

''' <summary>
''' What TypeQuote.CheckPrices found wrong with a quote.
''' </summary>
Public Enum enuPriceError
    enuNone
    enuZero
    enuNegative
    enuSpike
    enuHighLow
End Enum
