' Hands out INSTimeZone objects by enuNSTimeZone id and converts dates between two ids or to and
' from UTC, with a bUseDST flag on each conversion. SystemTimeZone is the one writable setting.
Option Explicit On

<System.Runtime.InteropServices.Guid("DC037531-B90C-487D-949A-850FCC972731")> Public Interface INSTimeZoneMgr

    #Region "Timezone Manager Interface Properties"
    Property SystemTimeZone() As enuNSTimeZone
    ''' <summary>
    ''' As the Default property, TimeZone lets a caller write oMgr(nId) instead of
    ''' oMgr.TimeZone(nId).
    ''' </summary>
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
    #End Region

    #Region "Timezone Manager Interface Method"
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String
    #End Region

End Interface
