Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' The zones of enuNSTimeZone on System.TimeZoneInfo. enuTZSystem is the zone of the computer
''' (or SystemTimeZone, once that names another zone).
''' </summary>
Public Class CTimeZoneMgr
    Implements VTBase70.INSTimeZoneMgr

    ''' <summary>
    ''' The system's names of each zone, by enuNSTimeZone value from enuTZDateline on: the Windows
    ''' name, then the IANA name (Linux, Mono), whichever the system knows.
    ''' </summary>
    Private Shared ReadOnly masZoneNames(,) As String = { _
        {"", ""}, _
        {"Dateline Standard Time", "Etc/GMT+12"}, {"UTC-11", "Pacific/Pago_Pago"}, _
        {"Hawaiian Standard Time", "Pacific/Honolulu"}, {"Alaskan Standard Time", "America/Anchorage"}, _
        {"Pacific Standard Time", "America/Los_Angeles"}, {"Mountain Standard Time", "America/Denver"}, _
        {"US Mountain Standard Time", "America/Phoenix"}, {"Canada Central Standard Time", "America/Regina"}, _
        {"Central Standard Time", "America/Chicago"}, {"Central Standard Time (Mexico)", "America/Mexico_City"}, _
        {"Central America Standard Time", "America/Guatemala"}, {"Eastern Standard Time", "America/New_York"}, _
        {"SA Pacific Standard Time", "America/Bogota"}, {"US Eastern Standard Time", "America/Indiana/Indianapolis"}, _
        {"Atlantic Standard Time", "America/Halifax"}, {"SA Western Standard Time", "America/La_Paz"}, _
        {"Pacific SA Standard Time", "America/Santiago"}, {"Newfoundland Standard Time", "America/St_Johns"}, _
        {"E. South America Standard Time", "America/Sao_Paulo"}, {"SA Eastern Standard Time", "America/Cayenne"}, _
        {"Greenland Standard Time", "America/Godthab"}, {"UTC-02", "Atlantic/South_Georgia"}, _
        {"Azores Standard Time", "Atlantic/Azores"}, {"Cape Verde Standard Time", "Atlantic/Cape_Verde"}, _
        {"GMT Standard Time", "Europe/London"}, {"Greenwich Standard Time", "Atlantic/Reykjavik"}, _
        {"Central Europe Standard Time", "Europe/Budapest"}, {"Romance Standard Time", "Europe/Paris"}, _
        {"Central European Standard Time", "Europe/Warsaw"}, {"W. Europe Standard Time", "Europe/Berlin"}, _
        {"W. Central Africa Standard Time", "Africa/Lagos"}, {"South Africa Standard Time", "Africa/Johannesburg"}, _
        {"E. Europe Standard Time", "Europe/Chisinau"}, {"GTB Standard Time", "Europe/Bucharest"}, _
        {"Israel Standard Time", "Asia/Jerusalem"}, {"Egypt Standard Time", "Africa/Cairo"}, _
        {"FLE Standard Time", "Europe/Kiev"}, {"E. Africa Standard Time", "Africa/Nairobi"}, _
        {"Russian Standard Time", "Europe/Moscow"}, {"Iran Standard Time", "Asia/Tehran"}, _
        {"Caucasus Standard Time", "Asia/Yerevan"}, {"Arab Standard Time", "Asia/Riyadh"}, _
        {"Arabian Standard Time", "Asia/Dubai"}, {"Arabic Standard Time", "Asia/Baghdad"}, _
        {"Afghanistan Standard Time", "Asia/Kabul"}, {"West Asia Standard Time", "Asia/Tashkent"}, _
        {"Ekaterinburg Standard Time", "Asia/Yekaterinburg"}, {"India Standard Time", "Asia/Kolkata"}, _
        {"Nepal Standard Time", "Asia/Kathmandu"}, {"Sri Lanka Standard Time", "Asia/Colombo"}, _
        {"Central Asia Standard Time", "Asia/Almaty"}, {"N. Central Asia Standard Time", "Asia/Novosibirsk"}, _
        {"Myanmar Standard Time", "Asia/Rangoon"}, {"SE Asia Standard Time", "Asia/Bangkok"}, _
        {"North Asia Standard Time", "Asia/Krasnoyarsk"}, {"North Asia East Standard Time", "Asia/Irkutsk"}, _
        {"Taipei Standard Time", "Asia/Taipei"}, {"W. Australia Standard Time", "Australia/Perth"}, _
        {"China Standard Time", "Asia/Shanghai"}, {"Singapore Standard Time", "Asia/Singapore"}, _
        {"Tokyo Standard Time", "Asia/Tokyo"}, {"Yakutsk Standard Time", "Asia/Yakutsk"}, _
        {"Korea Standard Time", "Asia/Seoul"}, {"Cen. Australia Standard Time", "Australia/Adelaide"}, _
        {"AUS Central Standard Time", "Australia/Darwin"}, {"AUS Eastern Standard Time", "Australia/Sydney"}, _
        {"West Pacific Standard Time", "Pacific/Port_Moresby"}, {"Vladivostok Standard Time", "Asia/Vladivostok"}, _
        {"Tasmania Standard Time", "Australia/Hobart"}, {"E. Australia Standard Time", "Australia/Brisbane"}, _
        {"Central Pacific Standard Time", "Pacific/Guadalcanal"}, {"Fiji Standard Time", "Pacific/Fiji"}, _
        {"New Zealand Standard Time", "Pacific/Auckland"}, {"Tonga Standard Time", "Pacific/Tongatapu"}}

    ''' <summary>
    ''' The zone that enuTZSystem stands for. When it is enuTZSystem itself, that means the
    ''' computer's local zone.
    ''' </summary>
    Private mnSystemTimeZone As enuNSTimeZone = enuNSTimeZone.enuTZSystem
    ''' <summary>
    ''' Built zones, by id, filled on first use by Zone. The dictionary also serves as the lock for
    ''' that cache and for SystemTimeZone.
    ''' </summary>
    Private ReadOnly moZones As New Generic.Dictionary(Of enuNSTimeZone, CTimeZone)

    Public Property SystemTimeZone() As enuNSTimeZone Implements VTBase70.INSTimeZoneMgr.SystemTimeZone
        Get
            Return mnSystemTimeZone
        End Get
        Set(ByVal Value As enuNSTimeZone)
            SyncLock moZones
                mnSystemTimeZone = Value
                ' Only the enuTZSystem entry is dropped, so the next Zone call rebuilds it from
                ' the new setting. Other cached zones stay, and CTimeZone objects handed out
                ' earlier keep their old TimeZoneInfo.
                moZones.Remove(enuNSTimeZone.enuTZSystem)
            End SyncLock
        End Set
    End Property

    Default Public ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As VTBase70.INSTimeZone Implements VTBase70.INSTimeZoneMgr.TimeZone
        Get
            ' Same zone object as Zone returns, typed as the interface.
            Return Zone(nTZId)
        End Get
    End Property

    ''' <summary>
    ''' The zone of nTZId; a value outside the enum's range is the system zone. A zone the system
    ''' does not know is logged and taken as UTC.
    ''' </summary>
    Friend Function Zone(ByVal nTZId As enuNSTimeZone) As CTimeZone
        Dim oInfo As TimeZoneInfo = Nothing
        Dim sName As String

        ' For example, any value past enuTZLast gets the system zone, whose entry is cached under
        ' enuTZSystem.
        If nTZId < enuNSTimeZone.enuTZFirst OrElse nTZId > enuNSTimeZone.enuTZLast Then nTZId = enuNSTimeZone.enuTZSystem
        ' SyncLock is re-entrant on one thread, so the recursive Zone call below can take the same
        ' lock without blocking.
        SyncLock moZones
            If Not moZones.ContainsKey(nTZId) Then
                If nTZId = enuNSTimeZone.enuTZSystem AndAlso mnSystemTimeZone <> enuNSTimeZone.enuTZSystem Then
                    ' The system entry keeps Id enuTZSystem but shares the other zone's
                    ' TimeZoneInfo. The recursive call also builds and caches that zone under its
                    ' own id.
                    moZones(nTZId) = New CTimeZone(nTZId, Zone(mnSystemTimeZone).Info)
                ElseIf nTZId = enuNSTimeZone.enuTZSystem Then
                    ' TimeZoneInfo.Local is captured on first use and then cached; it is not read
                    ' again until SystemTimeZone is set.
                    moZones(nTZId) = New CTimeZone(nTZId, TimeZoneInfo.Local)
                Else
                    ' Row nTZId of masZoneNames is tried, Windows name first, then the IANA name.
                    ' An unknown id raises TimeZoneNotFoundException, which is swallowed so the
                    ' next name is tried; the first name found ends the loop. Other exceptions
                    ' leave Zone.
                    For Each sName In New String() {masZoneNames(nTZId, 0), masZoneNames(nTZId, 1)}
                        Try
                            oInfo = TimeZoneInfo.FindSystemTimeZoneById(sName)
                            Exit For
                        Catch ex As TimeZoneNotFoundException
                        End Try
                    Next
                    ' The UTC fallback is cached like any other zone, so the log line is written
                    ' only once per zone until the entry is dropped.
                    If oInfo Is Nothing Then
                        modOTError.Log("CTimeZoneMgr: time zone {0} ({1}) is not known here, UTC is used", masZoneNames(nTZId, 0), masZoneNames(nTZId, 1))
                        oInfo = TimeZoneInfo.Utc
                    End If
                    moZones(nTZId) = New CTimeZone(nTZId, oInfo)
                End If
            End If
            ' Whichever branch ran, the returned object is the one now cached, so later calls get
            ' the same instance.
            Return moZones(nTZId)
        End SyncLock
    End Function

    Public Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements VTBase70.INSTimeZoneMgr.ConvertDate
        Dim sNativeInfo As String = String.Empty
        Try
            ' The conversion goes through UTC: the source zone's ToUTC, then the target zone's
            ' FromUTC. With bUseDST False, 10:00 Eastern (base offset -5 h) becomes 15:00 UTC,
            ' then 16:00 in Paris (base +1 h). If the filter lets an error be caught, it is logged
            ' and the result stays the default Date.
            ConvertDate = Zone(nTZTo).FromUTC(Zone(nTZFrom).ToUTC(dDate, bUseDST), bUseDST)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements VTBase70.INSTimeZoneMgr.ConvertDateToUTC
        Dim sNativeInfo As String = String.Empty
        Try
            ' ToUTC subtracts the zone's offset. Without bUseDST only the base offset is used,
            ' e.g. 10:00 at +01:00 gives 09:00.
            ConvertDateToUTC = Zone(nTZFrom).ToUTC(dTZDate, bUseDST)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements VTBase70.INSTimeZoneMgr.ConvertDateFromUTC
        Dim sNativeInfo As String = String.Empty
        Try
            ' FromUTC with bUseDST applies the daylight rule in force on that date; without it,
            ' only the base offset is added.
            ConvertDateFromUTC = Zone(nTZTo).FromUTC(dUTCDate, bUseDST)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The standard offset and the zone's Windows name, e.g. "(UTC-05:00) Eastern Standard Time";
    ''' the same text on every system.
    ''' </summary>
    Public Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String Implements VTBase70.INSTimeZoneMgr.GetTimeZoneDisplayName
        Dim sNativeInfo As String = String.Empty
        Dim oZone As CTimeZone
        Dim sOffset As String
        Try
            oZone = Zone(nTimeZoneId)
            ' Duration drops the sign, so the sign is added by hand. An offset of -05:00 gives
            ' "(UTC-05:00) ", +05:30 gives "(UTC+05:30) ", and zero gives "+". DST is ignored
            ' because only BaseUtcOffset is used.
            sOffset = "(UTC" & IIf(oZone.Info.BaseUtcOffset < TimeSpan.Zero, "-", "+") & oZone.Info.BaseUtcOffset.Duration.ToString("hh\:mm") & ") "
            If oZone.Id = enuNSTimeZone.enuTZSystem Then
                ' The system zone has no table row, so its name comes from
                ' TimeZoneInfo.StandardName, which the system supplies. When SystemTimeZone names
                ' another zone, that is the other zone's standard name.
                GetTimeZoneDisplayName = sOffset & oZone.Info.StandardName
            Else
                ' The other zones always show column 0, the Windows name, even when the IANA name
                ' was the one the system found.
                GetTimeZoneDisplayName = sOffset & masZoneNames(oZone.Id, 0)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
