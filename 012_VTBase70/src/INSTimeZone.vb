' Describes one time zone through its bias values and a daylight-range test. ConvertDateFrom and
' ConvertDateTo convert a date between this zone and another INSTimeZone, each taking its own
' bUseDST flag.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("77465AC2-F6E4-4664-BB4F-1B0613622FD5")> Public Interface INSTimeZone

    #Region "Properties"
    ReadOnly Property Id() As enuNSTimeZone
    Function DateInDaylightRange(ByVal dDate As Date) As Boolean
    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    ReadOnly Property DiffGMT() As Double
    #End Region

    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date

End Interface
