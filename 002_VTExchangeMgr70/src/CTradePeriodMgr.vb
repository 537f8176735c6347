Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError

''' <summary>
''' Hands out the trade periods (INSTradePeriodPC) of the exchanges in Exchanges.txt, in the
''' program's folder: one per symbol, country, exchange, periodicity, compression and time zone,
''' counted by reference. Ticks, volume and range bars get a CTradePeriodPCNT (bars numbered on
''' the loaded price data), the other periodicities a CTradePeriodPC (bars numbered on the
''' calendar). The program keeps one in goTradePeriodMgr.
''' </summary>
Public Class CTradePeriodMgr

    Private Const EXCHANGE_FILE As String = "Exchanges.txt"

    ''' <summary>
    ''' The exchanges of the file by "COUNTRY|EXCHANGE", and in the file's order.
    ''' </summary>
    Private ReadOnly moExchanges As New Generic.Dictionary(Of String, CTradePeriod)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly moExchangeList As New Generic.List(Of CTradePeriod)
    Private ReadOnly moTradePeriods As New Generic.Dictionary(Of String, CTradePeriodPCBase)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The default exchange's trade periods handed out by DefaultTP and Item; each holds one
    ''' reference, kept while the manager lives.
    ''' </summary>
    Private ReadOnly moDefaultTPs As New Generic.Dictionary(Of String, VTBase70.INSTradePeriodPC)
    Private ReadOnly moTimeZoneMgr As New CTimeZoneMgr

    ''' <summary>
    ''' Reads the exchanges. A file that is missing or wrong is logged, and the manager hands out
    ''' no trade period.
    ''' </summary>
    Public Sub New()
        Dim sNativeInfo As String = String.Empty
        Try
            LoadExchanges(VTUtility70.modAppUtils.AppPath() & "\" & EXCHANGE_FILE)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lines of [Exchanges]: Country,Exchange,TimeZone,TickSize,PriceModifier,AllSessions,Holidays,
    ''' Session[,Session...]; lines of [Holidays]: Calendar,Year,month/day month/day ...
    ''' </summary>
    Private Sub LoadExchanges(ByVal sFile As String)
        Dim colHolidays As New Generic.Dictionary(Of String, Generic.List(Of Date))(StringComparer.OrdinalIgnoreCase)
        Dim colExchangeLines As New Generic.List(Of String())
        Dim sLine As String, sSection As String = String.Empty, sDay As String
        Dim asFields() As String
        Dim oTradePeriod As CTradePeriod
        Dim oCulture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        For Each sLine In File.ReadAllLines(sFile)
            sLine = Trim(sLine)
            If sLine.Length = 0 OrElse sLine.StartsWith(";") Then Continue For
            If sLine.StartsWith("[") Then
                sSection = UCase(sLine)
                Continue For
            End If
            asFields = Split(sLine, ",")
            If sSection = "[HOLIDAYS]" Then
                If Not colHolidays.ContainsKey(asFields(0)) Then colHolidays(asFields(0)) = New Generic.List(Of Date)
                For Each sDay In Split(Trim(asFields(2)), " ")
                    If sDay.Length > 0 Then colHolidays(asFields(0)).Add(Date.ParseExact(asFields(1) & "/" & sDay, "yyyy/M/d", oCulture))
                Next
            ElseIf sSection = "[EXCHANGES]" Then
                colExchangeLines.Add(asFields)
            End If
        Next

        For Each asFields In colExchangeLines
            If Not colHolidays.ContainsKey(asFields(6)) Then colHolidays(asFields(6)) = New Generic.List(Of Date)
            oTradePeriod = New CTradePeriod(asFields(0), asFields(1), _
                                            moTimeZoneMgr.Zone(CType([Enum].Parse(GetType(enuNSTimeZone), asFields(2)), enuNSTimeZone)), _
                                            Double.Parse(asFields(3), oCulture), Double.Parse(asFields(4), oCulture), asFields(5) = "1", _
                                            asFields.Skip(7).ToArray, New Generic.List(Of Date)(colHolidays(asFields(6))))
            moExchanges(asFields(0) & "|" & asFields(1)) = oTradePeriod
            moExchangeList.Add(oTradePeriod)
        Next
    End Sub

    ''' <summary>
    ''' The exchange of the file; for an exchange it does not hold, the first one of the country,
    ''' else the first one of the file (the default exchange).
    ''' </summary>
    Private Function FindExchange(ByVal sCountry As String, ByVal sExchange As String) As CTradePeriod
        Dim oTradePeriod As CTradePeriod = Nothing

        If moExchanges.TryGetValue(sCountry & "|" & sExchange, oTradePeriod) Then Return oTradePeriod
        For Each oTradePeriod In moExchangeList
            If String.Equals(oTradePeriod.Country, sCountry, StringComparison.OrdinalIgnoreCase) Then Return oTradePeriod
        Next
        If moExchangeList.Count > 0 Then Return moExchangeList(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' The trade period of the symbol's exchange for nPeriodicity and nCompression, its dates in
    ''' nTimeZone (a zone outside enuNSTimeZone's range: the exchange's own zone). Each call takes
    ''' a reference, and oNotify (may be Nothing) is told of the period's changes; FreeReference
    ''' gives it back. Nothing when no exchange was read.
    ''' </summary>
    Public Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nTimeZone As enuNSTimeZone, ByVal oNotify As VTUtility70.ITradePeriodNotify) As VTBase70.INSTradePeriodPC
        Dim sNativeInfo As String = String.Empty
        Dim oExchange As CTradePeriod
        Dim oTradePeriodPC As CTradePeriodPCBase = Nothing
        Dim sKey As String

        Try
            SyncLock moTradePeriods
                oExchange = FindExchange(sCountry & String.Empty, sExchange & String.Empty)
                If oExchange Is Nothing Then Exit Function
                If nTimeZone < enuNSTimeZone.enuTZFirst OrElse nTimeZone > enuNSTimeZone.enuTZLast Then nTimeZone = oExchange.TimeZone.Id
                sKey = String.Join("|", sSymbol & String.Empty, oExchange.Country, oExchange.Exchange, CInt(nPeriodicity), nCompression, CInt(nTimeZone))
                If Not moTradePeriods.TryGetValue(sKey, oTradePeriodPC) Then
                    If nPeriodicity <= enuPeriodicity.enuPeriodTicks Then
                        oTradePeriodPC = New CTradePeriodPCNT
                    Else
                        oTradePeriodPC = New CTradePeriodPC
                    End If
                    oTradePeriodPC.AddReference(oNotify)
                    oTradePeriodPC.Initialize(oExchange.Copy(sSymbol, moTimeZoneMgr.Zone(nTimeZone)), nPeriodicity, nCompression)
                    moTradePeriods(sKey) = oTradePeriodPC
                Else
                    oTradePeriodPC.AddReference(oNotify)
                End If
                GetReference = CType(oTradePeriodPC, VTBase70.INSTradePeriodPC)
            End SyncLock
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Gives back one reference of GetReference, with the oNotify given there. The last one
    ''' terminates the trade period.
    ''' </summary>
    Public Sub FreeReference(ByVal oTradePeriod As VTBase70.INSTradePeriodPC, ByVal oNotify As VTUtility70.ITradePeriodNotify)
        Dim sNativeInfo As String = String.Empty
        Dim oPair As Generic.KeyValuePair(Of String, CTradePeriodPCBase)
        Dim sKey As String = Nothing

        Try
            If oTradePeriod Is Nothing Then Exit Sub
            SyncLock moTradePeriods
                For Each oPair In moTradePeriods
                    If oPair.Value Is oTradePeriod Then
                        sKey = oPair.Key
                        Exit For
                    End If
                Next
                If sKey Is Nothing Then Exit Sub
                moTradePeriods(sKey).FreeReference(oNotify)
                If moTradePeriods(sKey).ReferenceCount <= 0 Then
                    moTradePeriods.Remove(sKey)
                    CType(oTradePeriod, CTradePeriodPCBase).Destroy()
                End If
            End SyncLock
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The default exchange's (the file's first) trade period, its dates in the computer's time
    ''' zone. It stays while the manager lives: callers take no reference and free none.
    ''' </summary>
    Public Function DefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As VTBase70.INSTradePeriodPC
        Dim sNativeInfo As String = String.Empty
        Dim sKey As String = CInt(nPeriodicity) & "|" & nCompression

        Try
            SyncLock moDefaultTPs
                If Not moDefaultTPs.ContainsKey(sKey) AndAlso moExchangeList.Count > 0 Then
                    moDefaultTPs(sKey) = GetReference(String.Empty, moExchangeList(0).Country, moExchangeList(0).Exchange, nPeriodicity, nCompression, enuNSTimeZone.enuTZSystem, Nothing)
                End If
                If moDefaultTPs.ContainsKey(sKey) Then DefaultTP = moDefaultTPs(sKey)
            End SyncLock
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The same as DefaultTP.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As VTBase70.INSTradePeriodPC
        Get
            Return DefaultTP(nPeriodicity, nCompression)
        End Get
    End Property

    ''' <summary>
    ''' The date of the bar that holds dDate (a time of the computer's zone) on the exchange.
    ''' </summary>
    Public Function MakeTradeDate(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Dim sNativeInfo As String = String.Empty
        Dim oTradePeriod As VTBase70.INSTradePeriodPC = Nothing

        Try
            oTradePeriod = GetReference(String.Empty, sCountry, sExchange, nPeriodicity, nCompression, enuNSTimeZone.enuTZSystem, Nothing)
            MakeTradeDate = oTradePeriod.MakeTradeDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            FreeReference(oTradePeriod, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' The time zones, for their names (GetTimeZoneDisplayName of a trade period's TimeZone) and
    ''' conversions.
    ''' </summary>
    Public Function TimeZoneMgr() As VTBase70.INSTimeZoneMgr
        Return moTimeZoneMgr
    End Function

End Class
