Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' The one order route of the Elite Broker: day and good-till-cancelled market, limit, stop and
''' stop limit orders, which it can replace, on stocks and forex (no options or futures).
''' </summary>
Public Class CDalrizaRoute
    Implements IRoute

    ''' <summary>
    ''' Flags with an initializer start True and the rest start False, so by default the route takes
    ''' day and GTC market, limit, stop and stop limit orders and allows them to be replaced.
    ''' </summary>
    Public Property AllowDay() As Boolean = True Implements IRoute.AllowDay
    Public Property AllowDayPlus() As Boolean Implements IRoute.AllowDayPlus
    Public Property AllowGTC() As Boolean = True Implements IRoute.AllowGTC
    Public Property AllowIOC() As Boolean Implements IRoute.AllowIOC
    Public Property AllowMarket() As Boolean = True Implements IRoute.AllowMarket
    Public Property AllowMOC() As Boolean Implements IRoute.AllowMOC
    Public Property AllowMOO() As Boolean Implements IRoute.AllowMOO
    Public Property AllowOptions() As Boolean Implements IRoute.AllowOptions
    Public Property AllowFutures() As Boolean Implements IRoute.AllowFutures
    Public Property AllowPref() As Boolean Implements IRoute.AllowPref
    Public Property AllowReplace() As Boolean = True Implements IRoute.AllowReplace
    Public Property AllowStop() As Boolean = True Implements IRoute.AllowStop
    Public Property AllowStopLimit() As Boolean = True Implements IRoute.AllowStopLimit
    Public Property AllowTimeTriggered() As Boolean Implements IRoute.AllowTimeTriggered
    Public Property AllowTrailingStop() As Boolean Implements IRoute.AllowTrailingStop
    Public Property DefaultRoute() As Boolean = True Implements IRoute.DefaultRoute
    Public Property Name() As String = "Dalriza" Implements IRoute.Name

    ''' <summary>
    ''' Maps each order type to its Allow flag and reads it at call time, so a flag changed after
    ''' construction takes effect. Types without a case return False, so AllowTrailingStop, AllowMOC
    ''' and the other unused flags do not widen what this check accepts.
    ''' </summary>
    Public Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IRoute.IsAllowableOrderType
        Select Case nOrderType
            Case IOrder.enuOrderType.enuMarket : Return AllowMarket
            ' Limit orders have no flag of their own and always pass, even though the other types
            ' can be switched off.
            Case IOrder.enuOrderType.enuLimit : Return True
            Case IOrder.enuOrderType.enuStopMarket : Return AllowStop
            Case IOrder.enuOrderType.enuStopLimit : Return AllowStopLimit
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Only day and GTC are checked against their flags. Any other time in force, IOC included,
    ''' returns False even when AllowIOC or AllowDayPlus is set True.
    ''' </summary>
    Public Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean Implements IRoute.IsAllowableTIF
        Select Case nTimeInForce
            Case IOrder.enuTimeInForce.enuDay : Return AllowDay
            Case IOrder.enuTimeInForce.enuGTC : Return AllowGTC
        End Select
        Return False
    End Function

End Class
