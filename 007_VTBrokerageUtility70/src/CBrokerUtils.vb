Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' Helpers the broker clients share.
''' </summary>
Public NotInheritable Class CBrokerUtils

    ''' <summary>
    ''' A new, empty position manager for the position's account and underlyer.
    ''' </summary>
    Public Shared Function CreatePosition(ByVal oPosition As IPosition) As IPositionManager
        Return New CPositionManager With {.AccountName = oPosition.AccountName, .Symbol = oPosition.UnderlyerSymbol, .Country = oPosition.UnderlyerCountry,
                                          .Exchange = oPosition.UnderlyerExchange, .SymbolType = oPosition.UnderlyerSymbolType}
    End Function

End Class
