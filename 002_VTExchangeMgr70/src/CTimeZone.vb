Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' One time zone of enuNSTimeZone, on the system's own time-zone data (System.TimeZoneInfo).
''' Biases are in minutes as Windows gives them (UTC = local time + bias), DiffGMT in hours east
''' of GMT.
''' </summary>
Public Class CTimeZone
    Implements VTBase70.INSTimeZone

    Private mnId As enuNSTimeZone
    Private moInfo As TimeZoneInfo

    Friend Sub New(ByVal nId As enuNSTimeZone, ByVal oInfo As TimeZoneInfo)
        mnId = nId
        moInfo = oInfo
    End Sub

    Friend ReadOnly Property Info() As TimeZoneInfo
        Get
            Return moInfo
        End Get
    End Property

    Public ReadOnly Property Id() As enuNSTimeZone Implements VTBase70.INSTimeZone.Id
        Get
            Return mnId
        End Get
    End Property

    Public Function DateInDaylightRange(ByVal dDate As Date) As Boolean Implements VTBase70.INSTimeZone.DateInDaylightRange
        Dim sNativeInfo As String = String.Empty
        Try
            DateInDaylightRange = moInfo.IsDaylightSavingTime(DateTime.SpecifyKind(dDate, DateTimeKind.Unspecified))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public ReadOnly Property Bias() As Double Implements VTBase70.INSTimeZone.Bias
        Get
            Return -moInfo.BaseUtcOffset.TotalMinutes
        End Get
    End Property

    Public ReadOnly Property StandardBias() As Double Implements VTBase70.INSTimeZone.StandardBias
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The shift of the daylight rule in force today, e.g. -60; 0 where the zone keeps no DST.
    ''' </summary>
    Public ReadOnly Property DaylightBias() As Double Implements VTBase70.INSTimeZone.DaylightBias
        Get
            Dim oRule As TimeZoneInfo.AdjustmentRule
            For Each oRule In moInfo.GetAdjustmentRules()
                If oRule.DateStart <= Today AndAlso oRule.DateEnd >= Today Then Return -oRule.DaylightDelta.TotalMinutes
            Next
            Return 0
        End Get
    End Property

    Public ReadOnly Property DiffGMT() As Double Implements VTBase70.INSTimeZone.DiffGMT
        Get
            Return moInfo.BaseUtcOffset.TotalHours
        End Get
    End Property

    ''' <summary>
    ''' dDate, a time of oTimeZoneFrom, as the time of this zone.
    ''' </summary>
    Public Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As VTBase70.INSTimeZone, ByVal bUseDST As Boolean) As Date Implements VTBase70.INSTimeZone.ConvertDateFrom
        Dim sNativeInfo As String = String.Empty
        Try
            ConvertDateFrom = FromUTC(CType(oTimeZoneFrom, CTimeZone).ToUTC(dDate, bUseDST), bUseDST)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' dDate, a time of this zone, as the time of oTimeZoneTo.
    ''' </summary>
    Public Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As VTBase70.INSTimeZone, ByVal bUseDST As Boolean) As Date Implements VTBase70.INSTimeZone.ConvertDateTo
        Dim sNativeInfo As String = String.Empty
        Try
            ConvertDateTo = CType(oTimeZoneTo, CTimeZone).FromUTC(ToUTC(dDate, bUseDST), bUseDST)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Without bUseDST only the standard offset counts. A time that the clock skips when DST
    ''' begins is taken at the standard offset.
    ''' </summary>
    Friend Function ToUTC(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
        If bUseDST Then
            Return DateTime.SpecifyKind(dDate, DateTimeKind.Unspecified) - moInfo.GetUtcOffset(DateTime.SpecifyKind(dDate, DateTimeKind.Unspecified))
        End If
        Return DateTime.SpecifyKind(dDate, DateTimeKind.Unspecified) - moInfo.BaseUtcOffset
    End Function

    Friend Function FromUTC(ByVal dUTCDate As Date, ByVal bUseDST As Boolean) As Date
        If bUseDST Then
            Return DateTime.SpecifyKind(TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(dUTCDate, DateTimeKind.Utc), moInfo), DateTimeKind.Unspecified)
        End If
        Return DateTime.SpecifyKind(dUTCDate, DateTimeKind.Unspecified) + moInfo.BaseUtcOffset
    End Function

End Class
