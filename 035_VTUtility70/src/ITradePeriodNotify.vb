Option Strict Off
Option Explicit On

''' <summary>
''' A client of a trade period: the period tells it when it has been initialized (its calendar is
''' in place) and when it is being terminated (it can still be queried while handling that).
''' </summary>
Public Interface ITradePeriodNotify

    Enum enuTradePeriodChangedType
        Initialized = 0
        Terminated = 1
    End Enum

    Sub NotifyChange(ByVal oTradePeriod As VTBase70.INSTradePeriodPC, ByVal nMessage As enuTradePeriodChangedType, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short)

End Interface
