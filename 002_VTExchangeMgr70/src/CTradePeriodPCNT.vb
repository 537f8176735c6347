' Serves trade-period queries for one periodicity and compression by splitting the work between
' two sources. Session, time-zone, DST, date-bound and validity questions go to a one-minute
' trade-period reference taken from goTradePeriodMgr for the same country, exchange and calculated
' time zone. Symbol, tick size, price modifier and holiday data come from the wrapped
' CTradePeriod. Bar positions come from the data provider set through SetDP: dates map to the TBO
' of a matching record, and stepping, counting and snapping of dates all go through that TBO
' mapping, falling back when no records exist. Initialize must run before any query, since almost
' every member dereferences moTradePeriod or mo1MinPC, and Terminate gives the reference back.
Imports VTBase70.modOTError
Imports VTBase70.enuPeriodicity
Imports VTBase70.enuNSTimeZone
Imports VTUtility70.modUtilityMain

Partial Public Class CTradePeriodPCNT
    Inherits VTExchangeMgr70.CTradePeriodPCBase
    Implements VTBase70.INSTradePeriodPC
    
    ''' <summary>
    ''' One-minute reference from goTradePeriodMgr, acquired in Initialize and released in
    ''' Terminate; it answers every session, DST and calendar question this class does not compute
    ''' itself.
    ''' </summary>
    Private mo1MinPC As VTBase70.INSTradePeriodPC
    ''' <summary>
    ''' Source of country, exchange, symbol, tick size and holiday data; replaced on each Refresh.
    ''' </summary>
    Private moTradePeriod As CTradePeriod
    ''' <summary>
    ''' Data provider whose records drive the date/TBO conversions; it stays Nothing until SetDP is
    ''' called, and ConvertDateToTBO, ConvertTBOToDate and the methods built on them take fallback
    ''' paths when it is Nothing or holds no records.
    ''' </summary>
    Private moDP As VTBase70.COTDPBase

    ''' <summary>
    ''' Stores the settings and acquires the one-minute reference only when none is held, so
    ''' repeated calls through Refresh or Reset keep the same reference instead of taking another
    ''' from the manager; clients are told Initialized on every call.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal oTradePeriod As CTradePeriod, ByVal nPeriodicity As VTBase70.enuPeriodicity, nCompression As Short)
        moTradePeriod = oTradePeriod
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        If mo1MinPC Is Nothing Then
            mo1MinPC = goTradePeriodMgr.GetReference(Nothing, oTradePeriod.Country, oTradePeriod.Exchange, _
                        VTBase70.enuPeriodicity.enuPeriodMinutes, 1, moTradePeriod.CalculatedTimeZone, Nothing)
        End If
        NotifyClients(VTUtility70.ITradePeriodNotify.enuTradePeriodChangedType.Initialized)
    End Sub

    ''' <summary>
    ''' Clients are notified before anything is released, so their handlers still run while this
    ''' object's trade period is set; afterwards mo1MinPC and moTradePeriod are Nothing, and the
    ''' next Initialize acquires a fresh reference.
    ''' </summary>
    Friend Overrides Sub Terminate()
        NotifyClients(VTUtility70.ITradePeriodNotify.enuTradePeriodChangedType.Terminated)
        If Not mo1MinPC Is Nothing Then CType(goTradePeriodMgr, CTradePeriodMgr).FreeReference(mo1MinPC, Nothing)
        mo1MinPC = Nothing
        moTradePeriod = Nothing
    End Sub

    ''' <summary>
    ''' Full teardown: after Terminate it drops the client list and zeroes the reference count.
    ''' </summary>
    Friend Overrides Sub Destroy()
        Terminate()
        mcolNotify = Nothing
        mlRefCount = 0
    End Sub

    ''' <summary>
    ''' Re-runs initialization with the current trade period, keeping the stored periodicity and
    ''' compression.
    ''' </summary>
    Friend Overrides Sub Reset()
        Refresh(moTradePeriod)
    End Sub

    ''' <summary>
    ''' Swaps in a new trade period and re-initializes; a held one-minute reference is kept because
    ''' Initialize only acquires one when none is held.
    ''' </summary>
    Friend Overrides Sub Refresh(oTradePeriod As CTradePeriod)
        moTradePeriod = oTradePeriod
        Initialize(moTradePeriod, mnPeriodicity, mnCompression)
    End Sub

    Friend Overrides ReadOnly Property Country() As String
        Get
            Return moTradePeriod.Country
        End Get
    End Property

    Friend Overrides ReadOnly Property Exchange() As String
        Get
            Return moTradePeriod.Exchange
        End Get
    End Property

    Friend Overrides ReadOnly Property CalculatedTimeZone() As VTBase70.enuNSTimeZone
        Get
            Return moTradePeriod.CalculatedTimeZone
        End Get
    End Property

    ''' <summary>
    ''' Sends the change type together with this object's periodicity and compression to each
    ''' registered client, skipping Nothing entries.
    ''' </summary>
    Friend Sub NotifyClients(ByVal nMessage As VTUtility70.ITradePeriodNotify.enuTradePeriodChangedType)
        Dim oNotify As VTUtility70.ITradePeriodNotify
        For Each oNotify In mcolNotify
            If Not oNotify Is Nothing Then oNotify.NotifyChange(Me, nMessage, mnPeriodicity, mnCompression)
        Next
    End Sub

    Private ReadOnly Property Symbol() As String Implements VTBase70.INSTradePeriodPC.Symbol
        Get
            Return moTradePeriod.Symbol
        End Get
    End Property

    Private ReadOnly Property NSCountry() As String Implements VTBase70.INSTradePeriodPC.Country
        Get
            Return moTradePeriod.Country
        End Get
    End Property

    Private ReadOnly Property NSExchange() As String Implements VTBase70.INSTradePeriodPC.Exchange
        Get
            Return moTradePeriod.Exchange
        End Get
    End Property

    Private ReadOnly Property Periodicity() As VTBase70.enuPeriodicity Implements VTBase70.INSTradePeriodPC.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Private ReadOnly Property Compression() As Short Implements VTBase70.INSTradePeriodPC.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Private ReadOnly Property Offset() As Integer Implements VTBase70.INSTradePeriodPC.Offset
        Get
            Return mnOffset
        End Get
    End Property

    ''' <summary>
    ''' When FilterNativeException accepts the exception it is logged and the property returns 0;
    ''' exceptions the filter rejects propagate to the caller. The members below use the same guard
    ''' and then return their type's default value.
    ''' </summary>
    Public ReadOnly Property TickSize() As Double Implements VTBase70.INSTradePeriodPC.TickSize
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TickSize = moTradePeriod.TickSize
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property PriceModifier() As Double Implements VTBase70.INSTradePeriodPC.PriceModifier
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                PriceModifier = moTradePeriod.PriceModifier
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Private ReadOnly Property AllSessions() As Boolean Implements VTBase70.INSTradePeriodPC.AllSessions
        Get
            Return moTradePeriod.AllSessions
        End Get
    End Property

    Private ReadOnly Property NumSessions() As Short Implements VTBase70.INSTradePeriodPC.NumSessions
        Get
            Return moTradePeriod.NumSessions
        End Get
    End Property

    Private ReadOnly Property NumDailySessions() As Short Implements VTBase70.INSTradePeriodPC.NumDailySessions
        Get
            Return moTradePeriod.NumDailySessions
        End Get
    End Property

    Private ReadOnly Property TimeZone() As VTBase70.enuNSTimeZone Implements VTBase70.INSTradePeriodPC.TimeZone
        Get
            Return moTradePeriod.TimeZone.Id
        End Get
    End Property

    ''' <summary>
    ''' Time-zone conversions and DST checks are left entirely to the one-minute reference.
    ''' </summary>
    Private Function DateTZExchangeToLocal(dDate As Date, bUseDST As Boolean) As Date Implements VTBase70.INSTradePeriodPC.DateTZExchangeToLocal
        Return mo1MinPC.DateTZExchangeToLocal(dDate, bUseDST)
    End Function

    Private Function DateTZLocalToExchange(dDate As Date, bUseDST As Boolean) As Date Implements VTBase70.INSTradePeriodPC.DateTZLocalToExchange
        Return mo1MinPC.DateTZLocalToExchange(dDate, bUseDST)
    End Function

    ''' <summary>
    ''' Must be called for the TBO conversions to use real records; until then they take their
    ''' fallback paths.
    ''' </summary>
    Private Sub SetDP(oDP As VTBase70.COTDPBase) Implements VTBase70.INSTradePeriodPC.SetDP
        moDP = oDP
    End Sub

    Private Function IsDuringDST(dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.IsDuringDST
        Return mo1MinPC.IsDuringDST(dDate)
    End Function

    ''' <summary>
    ''' Holidays are read from the wrapped trade period, while sessions below are judged by the
    ''' one-minute reference.
    ''' </summary>
    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.IsHoliday
        Dim sNativeInfo As String = String.Empty
        Try
            IsHoliday = moTradePeriod.IsHoliday(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function InSession(ByVal dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.InSession
        Dim sNativeInfo As String = String.Empty
        Try
            InSession = mo1MinPC.InSession(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.AdjustDailyDate
        Dim sNativeInfo As String = String.Empty
        Try
            AdjustDailyDate = mo1MinPC.AdjustDailyDate(dDate, bLocalTime, dAdjustDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function AdjustDateDST(ByVal dDate As Date, bReverse As Boolean) As Date Implements VTBase70.INSTradePeriodPC.AdjustDateDST
        Dim sNativeInfo As String = String.Empty
        Try
            AdjustDateDST = mo1MinPC.AdjustDateDST(dDate, bReverse)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Private ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements VTBase70.INSTradePeriodPC.SessionOpen
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SessionOpen = mo1MinPC.SessionOpen(dWeekDate, nSession)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Private ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements VTBase70.INSTradePeriodPC.SessionClose
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SessionClose = mo1MinPC.SessionClose(dWeekDate, nSession)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Private ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements VTBase70.INSTradePeriodPC.SessionNumber
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SessionNumber = mo1MinPC.SessionNumber(dDate)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property NumBarsPerYear() As Integer Implements VTBase70.INSTradePeriodPC.NumBarsPerYear
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumBarsPerYear = mo1MinPC.NumBarsPerYear
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Maps a date to the TBO of the record FindRecordByDate returns, or 0 when there is no
    ''' provider or no records. Dates outside the records extend the TBO range by one: with records
    ''' carrying TBO 100 to 149, a date before the first record gives 99 and one after the last
    ''' gives 150, whether FindRecordByDate signals that with a negative result or with the first or
    ''' last index.
    ''' </summary>
    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements VTBase70.INSTradePeriodPC.ConvertDateToTBO
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lRecNum As Integer

            If moDP Is Nothing Then
                ConvertDateToTBO = 0
                Exit Function
            End If

            If moDP.NumRec = 0 Then
                ConvertDateToTBO = 0
                Exit Function
            End If

            lRecNum = moDP.FindRecordByDate(dDate)
            ' A negative result means no record matched; the side is picked by comparing with the
            ' first record's date.
            If lRecNum < 0 Then
                If dDate < moDP.Date(0) Then
                    ConvertDateToTBO = moDP.TBO(0) - 1
                Else
                    ConvertDateToTBO = moDP.TBO(moDP.NumRec - 1) + 1
                End If
            ElseIf lRecNum = 0 AndAlso dDate < moDP.Date(0) Then
                ConvertDateToTBO = moDP.TBO(0) - 1
            ElseIf lRecNum = moDP.NumRec - 1 AndAlso dDate > moDP.Date(moDP.NumRec - 1) Then
                ConvertDateToTBO = moDP.TBO(moDP.NumRec - 1) + 1
            Else
                ' A date inside the range takes the found record's TBO unchanged.
                ConvertDateToTBO = moDP.TBO(lRecNum)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Inverse of ConvertDateToTBO: a TBO that FindRecordByTBO places on a record yields that
    ''' record's date. A TBO below the first record's yields the one-minute reference's trade date
    ''' before the first record's date, and one above the last yields the trade date after the last
    ''' record's date; with the first record at TBO 100, both 98 and 99 land in the first of those
    ''' branches and give the same date.
    ''' </summary>
    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements VTBase70.INSTradePeriodPC.ConvertTBOToDate
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lRecNum As Integer

            ' With no provider or no records the answer is the trade date of the current time from
            ' the one-minute reference, whatever TBO is passed.
            If moDP Is Nothing Then
                ConvertTBOToDate = mo1MinPC.MakeTradeDate(Now())
                Exit Function
            End If

            If moDP.NumRec = 0 Then
                ConvertTBOToDate = mo1MinPC.MakeTradeDate(Now())
                Exit Function
            End If

            lRecNum = moDP.FindRecordByTBO(lTBO)
            If lRecNum < 0 Then
                If lTBO < moDP.TBO(0) Then
                    ConvertTBOToDate = mo1MinPC.PrevTradeDate(moDP.Date(0))
                Else
                    ConvertTBOToDate = mo1MinPC.NextTradeDate(moDP.Date(moDP.NumRec - 1))
                End If
            ElseIf lRecNum = 0 AndAlso lTBO < moDP.TBO(0) Then
                ConvertTBOToDate = mo1MinPC.PrevTradeDate(moDP.Date(0))
            ElseIf lRecNum = moDP.NumRec - 1 AndAlso lTBO > moDP.TBO(moDP.NumRec - 1) Then
                ConvertTBOToDate = mo1MinPC.NextTradeDate(moDP.Date(moDP.NumRec - 1))
            Else
                ConvertTBOToDate = moDP.Date(lRecNum)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Snaps a date onto a bar by a round trip through the TBO: a date mapped onto a record comes
    ''' back as that record's date, while a date beyond either end comes back through
    ''' ConvertTBOToDate's out-of-range branches as the one-minute reference's trade date next to
    ''' the first or last record. Without records the date is returned unchanged.
    ''' </summary>
    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.MakeTradeDate
        Dim sNativeInfo As String = String.Empty
        Try
            If moDP Is Nothing OrElse moDP.NumRec = 0 Then
                MakeTradeDate = dDate
                Exit Function
            End If
            MakeTradeDate = ConvertTBOToDate(ConvertDateToTBO(dDate))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts bars in TBO units, so a negative lNumBars moves backward; a date on the record with
    ''' TBO 120 plus 5 bars gives the date of the record with TBO 125, or the trade date after the
    ''' last record if no record holds 125 and it lies past the end. Without records the one-minute
    ''' reference does the counting.
    ''' </summary>
    Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements VTBase70.INSTradePeriodPC.DateBarsAfter
        Dim sNativeInfo As String = String.Empty
        Try
            If moDP Is Nothing OrElse moDP.NumRec = 0 Then
                DateBarsAfter = mo1MinPC.DateBarsAfter(dDate, lNumBars)
                Exit Function
            End If
            DateBarsAfter = ConvertTBOToDate(ConvertDateToTBO(dDate) + lNumBars)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Steps one TBO forward through the record mapping; PrevTradeDate below steps one back the
    ''' same way.
    ''' </summary>
    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.NextTradeDate
        Dim sNativeInfo As String = String.Empty
        Try
            NextTradeDate = ConvertTBOToDate(ConvertDateToTBO(dDate) + 1)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.PrevTradeDate
        Dim sNativeInfo As String = String.Empty
        Try
            PrevTradeDate = ConvertTBOToDate(ConvertDateToTBO(dDate) - 1)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Difference of the two TBOs, negative when dDate2 is earlier; dates on TBO 120 and 125 give
    ''' 5. Without records both dates map to 0, so the result is 0.
    ''' </summary>
    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements VTBase70.INSTradePeriodPC.NumTradeBarsBetween
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lTBO1 As Integer
            Dim lTBO2 As Integer

            lTBO1 = ConvertDateToTBO(dDate1)
            lTBO2 = ConvertDateToTBO(dDate2)

            NumTradeBarsBetween = lTBO2 - lTBO1
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Open and close dates and the overall date bounds come from the one-minute reference.
    ''' </summary>
    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.MakeOpenDate
        Dim sNativeInfo As String = String.Empty
        Try
            MakeOpenDate = mo1MinPC.MakeOpenDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.MakeCloseDate
        Dim sNativeInfo As String = String.Empty
        Try
            MakeCloseDate = mo1MinPC.MakeCloseDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub GetDateBounds(ByRef dMinDate As Date, ByRef dMaxDate As Date) Implements VTBase70.INSTradePeriodPC.GetDateBounds
        Dim sNativeInfo As String = String.Empty
        Try
            mo1MinPC.GetDateBounds(dMinDate, dMaxDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Dates from the first record's date up to, but not including, the last record's date are
    ''' accepted without asking the one-minute reference; the last record's date and anything
    ''' outside the records are judged by the reference's IsValidDate.
    ''' </summary>
    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.IsValidDate
        Dim sNativeInfo As String = String.Empty
        Try
            If Not moDP Is Nothing AndAlso moDP.NumRec > 0 Then
                If dDate >= moDP.Date(0) AndAlso dDate < moDP.Date(moDP.NumRec - 1) Then
                    IsValidDate = True
                    Exit Function
                End If
            End If
            IsValidDate = mo1MinPC.IsValidDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Accepts a date only if the one-minute reference finds it valid, then pushes it past the date
    ''' of record nRec - 1 so accepted dates strictly increase: with that record at 10:00:00.000, an
    ''' incoming 09:59 or 10:00 becomes 10:00:00.001, while 10:05 is kept. lTBO is advanced by one
    ''' for each accepted date; a rejected date leaves both ByRef outputs untouched.
    ''' </summary>
    Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, _
                                 ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements VTBase70.INSTradePeriodPC.ValidateDate
        Dim sNativeInfo As String = String.Empty
        Try
            If Not mo1MinPC.IsValidDate(dDate) Then
                ValidateDate = False
                Exit Function
            End If
            ' An nRec of 0 means there is no earlier record to compare with, so the date passes
            ' through unchanged.
            If nRec > 0 AndAlso dDate <= moDP.Date(nRec - 1) Then
                dValidDate = moDP.Date(nRec - 1).AddMilliseconds(1) 'valid date
            Else
                dValidDate = dDate
            End If
            lTBO = lTBO + 1
            ValidateDate = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
