Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' What a symbol's type tells about how it is traded.
''' </summary>
Public NotInheritable Class CSymbolUtils

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True for the types bought on a margin per unit (futures and their spreads, stock spreads,
    ''' bonds), which CTradeStats.Margin charges at that margin and not at the price: a trade's
    ''' size in them is an amount divided by the margin, not by the price.
    ''' </summary>
    Public Shared Function LeveragedInstrument(ByVal nSymbolType As enuSymbolType) As Boolean
        Select Case nSymbolType
            Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFutureSpread, enuSymbolType.enuSymbolTypeFutureBoxSpread, _
                 enuSymbolType.enuSymbolTypeStockSpread, enuSymbolType.enuSymbolTypeBond
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
