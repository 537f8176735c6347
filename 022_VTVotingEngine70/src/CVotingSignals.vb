Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' The signals of one strategy (or of all strategies) per periodicity and compression: a track
''' per trading system, the vote line, filters, orders and the voted statistics, with the signals
''' of each strategy as child signals. A track holds signals at records, each holding from its
''' record to the next; the vote line holds one voted position per record (enuSignalsLong,
''' enuSignalsShort, or enuSignalsNone when flat) with the number of tracks long and short there.
''' </summary>
Public Class CVotingSignals
    Implements INSVotingSignals

    ''' <summary>
    ''' One trading system's signals, kept as given to AddSystem. TrackPositions reads anRec front
    ''' to back and moves on only while anRec(j) &lt;= the record it is filling, so the records are
    ''' expected in ascending order.
    ''' </summary>
    Private Class CTrack
        Public sSystem As String
        Public bPassed As Boolean
        Public bForced As Boolean
        Public lColor As Integer
        ''' <summary>
        ''' Parallel arrays: anSig(j) is the signal the system gave at record anRec(j). AddSystem
        ''' fills both from the first lNumSignals entries of the caller's arrays.
        ''' </summary>
        Public anSig() As Integer
        Public anRec() As Integer
        ''' <summary>
        ''' Keeps its default value until SetTrackStatistics stores one.
        ''' </summary>
        Public tStats As TypeSysStats
    End Class

    ''' <summary>
    ''' A named filter with one long flag and one short flag per record. The array lengths are
    ''' whatever AddFilter took, and they are not checked against the vote line.
    ''' </summary>
    Private Class CFilter
        Public sName As String
        Public sShortName As String
        Public abLong() As Boolean
        Public abShort() As Boolean
    End Class

    ''' <summary>
    ''' Everything kept for one periodicity and compression. anSig, anLongScore and anShortScore
    ''' form the vote line. SetVoteLine and SetVoteLineRange always size all three together, so
    ''' StatsAt can index the score arrays at any record of anSig. The lengths of asSource, the
    ''' filter arrays and atOrders are independent of the vote line.
    ''' </summary>
    Private Class CPC
        Public ReadOnly colTracks As New List(Of CTrack)
        Public ReadOnly colFilters As New List(Of CFilter)
        ''' <summary>
        ''' Empty arrays, not Nothing, so a timeframe never written to can still be read: .Length,
        ''' Clone and Take work in NumVotedSignals, VotedSignals, HasVote, VotedFilter and CopyTo.
        ''' </summary>
        Public anSig() As Integer = {}
        Public anLongScore() As Short = {}
        Public anShortScore() As Short = {}
        Public asSource() As String = {}
        Public abLong() As Boolean = {}
        Public abShort() As Boolean = {}
        Public atOrders() As COrderStrategy = {}
        ''' <summary>
        ''' PC sets sig and sigOP to novs_none when it creates the entry, so a new timeframe reports
        ''' no voted signal until statistics are calculated or set.
        ''' </summary>
        Public tStats As TSTATS
    End Class

    ''' <summary>
    ''' Set once, in the constructor. StatsAt copies it into sStrategy, and GetSignals compares
    ''' against it ignoring case.
    ''' </summary>
    Private ReadOnly msUniqueId As String
    ''' <summary>
    ''' Tuple compares by value, so the same periodicity and compression always find the same CPC.
    ''' Entries are created lazily by PC, even by read-only calls such as NumTracks. CopyTo then
    ''' copies those empty entries as well.
    ''' </summary>
    Private ReadOnly mcolPCs As New Dictionary(Of Tuple(Of enuPeriodicity, Short), CPC)
    ''' <summary>
    ''' Kept in the order added and indexed by ChildSignals. Duplicates are allowed; GetSignals
    ''' returns the first child whose UniqueId matches.
    ''' </summary>
    Private ReadOnly mcolChildren As New List(Of INSVotingSignals)
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType

    ''' <summary>
    ''' sUniqueId names the strategy the signals are of; GetSignals finds them by it.
    ''' </summary>
    Public Sub New(ByVal sUniqueId As String)
        msUniqueId = sUniqueId
    End Sub

    ''' <summary>
    ''' Get-or-create. Every member that takes a periodicity and compression goes through here, so
    ''' no call ever finds a missing timeframe.
    ''' </summary>
    Private Function PC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPC
        Dim oKey As Tuple(Of enuPeriodicity, Short) = Tuple.Create(nPeriodicity, nCompression)
        Dim oPC As CPC = Nothing
        If Not mcolPCs.TryGetValue(oKey, oPC) Then
            oPC = New CPC
            oPC.tStats.sig = enuVotingSignals.novs_none
            oPC.tStats.sigOP = enuVotingSignals.novs_none
            mcolPCs.Add(oKey, oPC)
        End If
        Return oPC
    End Function

    ''' <summary>
    ''' Votes the tracks record by record into the vote line of nNumRec records: the position held
    ''' by more tracks than either other position (long, short, flat) wins, a tie is flat. With no
    ''' tracks nothing is voted.
    ''' </summary>
    Public Sub Vote(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer)
        ' Filled by the exception filter below and read by the handler. The When clause runs
        ' before the stack unwinds, so the native information is captured at the point of failure.
        Dim sNativeInfo As String = String.Empty
        ' Only exceptions that FilterNativeException accepts are caught and logged. Any other
        ' exception propagates to the caller.
        Try
            Dim oPC As CPC = PC(nPeriodicity, nCompression)
            ' Arrays of nNumRec records, all zero to start. A record where neither side wins keeps
            ' the default value of anSig.
            Dim anSig(nNumRec - 1) As Integer
            Dim anRec(nNumRec - 1) As Integer
            Dim anLong(nNumRec - 1) As Short
            Dim anShort(nNumRec - 1) As Short
            Dim nFlat As Integer

            ' With no tracks the sub returns before SetVoteLine, so any earlier vote line for this
            ' timeframe stays as it was.
            If oPC.colTracks.Count = 0 Then Exit Sub
            For Each oTrack As CTrack In oPC.colTracks
                ' Each track becomes one position per record from record 0, using its last signal
                ' at or before that record.
                Dim anPosition() As Integer = TrackPositions(oTrack, 0, nNumRec)
                For nRec As Integer = 0 To nNumRec - 1
                    ' The counts are Short, and they become the long and short scores handed to
                    ' SetVoteLine.
                    If anPosition(nRec) = enuSignals.enuSignalsLong Then anLong(nRec) = CShort(anLong(nRec) + 1)
                    If anPosition(nRec) = enuSignals.enuSignalsShort Then anShort(nRec) = CShort(anShort(nRec) + 1)
                Next nRec
            Next
            For nRec As Integer = 0 To nNumRec - 1
                anRec(nRec) = nRec
                ' Tracks holding neither long nor short. With 5 tracks, 2 long and 1 short leave 2
                ' flat. Long then beats short but does not beat flat, so the record stays unset.
                ' With 3 long, 1 short and 1 flat, the record is voted long.
                nFlat = oPC.colTracks.Count - anLong(nRec) - anShort(nRec)
                If anLong(nRec) > anShort(nRec) And anLong(nRec) > nFlat Then
                    anSig(nRec) = enuSignals.enuSignalsLong
                ElseIf anShort(nRec) > anLong(nRec) And anShort(nRec) > nFlat Then
                    anSig(nRec) = enuSignals.enuSignalsShort
                End If
            Next nRec
            ' The record list 0..nNumRec-1 and a signal count of nNumRec make SetVoteLine write
            ' every record. The whole vote line is replaced, and the per-record counts become its
            ' scores.
            SetVoteLine(nPeriodicity, nCompression, nNumRec, nNumRec, anSig, anRec, anLong, anShort)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the signals of one strategy, which GetSignals then finds by their UniqueId.
    ''' </summary>
    Public Sub AddChildSignals(ByVal oSignals As INSVotingSignals)
        mcolChildren.Add(oSignals)
    End Sub

    ''' <summary>
    ''' The track's position on lNumRec records from lStartRec: its signal at or before each
    ''' record, long or short, else flat.
    ''' </summary>
    Private Shared Function TrackPositions(ByVal oTrack As CTrack, ByVal lStartRec As Integer, ByVal lNumRec As Integer) As Integer()
        ' Holds only the requested window, but the loop starts at record 0. A signal given before
        ' lStartRec still sets the position held at lStartRec.
        Dim anPosition(lNumRec - 1) As Integer
        Dim nSig As Integer
        Dim j As Integer

        For nRec As Integer = 0 To lStartRec + lNumRec - 1
            ' j only moves forward, so tracks and records are each walked once. When several
            ' signals share a record, the last one in array order wins.
            Do While j < oTrack.anRec.Length AndAlso oTrack.anRec(j) <= nRec
                ' Only the long and short bits are kept, so any other signal makes the position
                ' zero until the next signal. Example: anRec={2,5}, anSig={long,short},
                ' lStartRec=3, lNumRec=4 gives long, long, short, short for records 3 to 6.
                ' Records before the first signal stay zero.
                nSig = oTrack.anSig(j) And (enuSignals.enuSignalsLong Or enuSignals.enuSignalsShort)
                j += 1
            Loop
            If nRec >= lStartRec Then anPosition(nRec - lStartRec) = nSig
        Next nRec
        Return anPosition
    End Function

    ''' <summary>
    ''' The voted signal on record nRec, the records the vote has held it (nRec included) and the
    ''' tracks that hold it there; no signal (novs_none) off the vote line.
    ''' </summary>
    Private Function StatsAt(ByVal oPC As CPC, ByVal nRec As Integer) As TSTATS
        ' Fields not set below keep their default values.
        Dim tStats As TSTATS
        Dim nFirst As Integer = nRec

        tStats.sig = enuVotingSignals.novs_none
        tStats.sigOP = enuVotingSignals.novs_none
        tStats.sStrategy = msUniqueId
        ' A record off the vote line gets only the novs_none signals and the strategy id.
        If nRec < 0 OrElse nRec >= oPC.anSig.Length Then Return tStats

        tStats.sig = oPC.anSig(nRec)
        ' Walks back over the run of equal signals to find where it began. With anSig = short,
        ' long, long, long and nRec=3, nFirst ends at 1, so DaysInSig is 3. It counts records.
        Do While nFirst > 0 AndAlso oPC.anSig(nFirst - 1) = tStats.sig
            nFirst -= 1
        Loop
        tStats.DaysInSig = nRec - nFirst + 1
        Select Case tStats.sig
            ' adv is the number of tracks holding the voted position at nRec: the long or short
            ' score, or for any other signal the tracks holding neither. The flat count uses the
            ' current number of tracks, which can differ from the number at the time of the vote.
            ' With 5 tracks and scores 2 long, 1 short, a long record gets adv 2.
            Case enuSignals.enuSignalsLong : tStats.adv = oPC.anLongScore(nRec)
            Case enuSignals.enuSignalsShort : tStats.adv = oPC.anShortScore(nRec)
            Case Else : tStats.adv = CShort(oPC.colTracks.Count - oPC.anLongScore(nRec) - oPC.anShortScore(nRec))
        End Select
        Return tStats
    End Function

#Region "INSVotingSignals"

    Public ReadOnly Property Symbol() As String Implements INSVotingSignals.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Country() As String Implements INSVotingSignals.Country
        Get
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String Implements INSVotingSignals.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType Implements INSVotingSignals.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    ''' <summary>
    ''' Stored as set; no member of this class reads it.
    ''' </summary>
    Public Property VotedPassed() As Boolean Implements INSVotingSignals.VotedPassed

    Public Sub SetSymbol(ByVal sSymbol As String) Implements INSVotingSignals.SetSymbol
        msSymbol = sSymbol
    End Sub

    Public Sub SetCountry(ByVal sCountry As String) Implements INSVotingSignals.SetCountry
        msCountry = sCountry
    End Sub

    Public Sub SetExchange(ByVal sExchange As String) Implements INSVotingSignals.SetExchange
        msExchange = sExchange
    End Sub

    Public Sub SetSymbolType(ByVal SymbolType As enuSymbolType) Implements INSVotingSignals.SetSymbolType
        mnSymbolType = SymbolType
    End Sub

    Public ReadOnly Property UniqueId() As String Implements INSVotingSignals.UniqueId
        Get
            Return msUniqueId
        End Get
    End Property

    ''' <summary>
    ''' Becomes true only after a vote line of at least one record is stored. Entries that PC
    ''' created through lookups keep empty arrays and do not count.
    ''' </summary>
    Public ReadOnly Property HasVote() As Boolean Implements INSVotingSignals.HasVote
        Get
            Return mcolPCs.Values.Any(Function(o) o.anSig.Length > 0)
        End Get
    End Property

    Public ReadOnly Property HasTracks() As Boolean Implements INSVotingSignals.HasTracks
        Get
            Return mcolPCs.Values.Any(Function(o) o.colTracks.Count > 0)
        End Get
    End Property

    Public ReadOnly Property HasFilters() As Boolean Implements INSVotingSignals.HasFilters
        Get
            Return mcolPCs.Values.Any(Function(o) o.colFilters.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Asking for a timeframe never written to creates its entry and returns 0.
    ''' </summary>
    Public Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumVotedSignals
        Return PC(nPeriodicity, nCompression).anSig.Length
    End Function

    ''' <summary>
    ''' One voted signal per record; anRec holds the records 0, 1, 2, ...
    ''' </summary>
    Public Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVotingSignals.VotedSignals
        Dim oPC As CPC = PC(nPeriodicity, nCompression)
        ' The caller gets copies; changing them does not touch the stored vote line.
        anSig = CType(oPC.anSig.Clone, Integer())
        ' Rebuilt rather than stored, since the line holds exactly one signal per record.
        anRec = Enumerable.Range(0, oPC.anSig.Length).ToArray
        anLongScore = CType(oPC.anLongScore.Clone, Short())
        anShortScore = CType(oPC.anShortScore.Clone, Short())
        Return anSig.Length
    End Function

    ''' <summary>
    ''' The records of the range on the vote line; returns their number.
    ''' </summary>
    Public Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVotingSignals.VotedSignalsRange
        Dim oPC As CPC = PC(nPeriodicity, nCompression)
        ' Clamps the count to the records that exist from lStartRec. With a line of 10 records,
        ' start 8 and 5 asked, 2 are copied. A start at or past the end gives 0. lStartRec must
        ' not be negative, because it reaches Array.Copy as a source index.
        Dim nNum As Integer = Math.Max(0, Math.Min(lNumRec, oPC.anSig.Length - lStartRec))
        ' With nNum 0 these become empty arrays, not Nothing.
        ReDim anSig(nNum - 1)
        ReDim anLongScore(nNum - 1)
        ReDim anShortScore(nNum - 1)
        If nNum = 0 Then Return 0
        Array.Copy(oPC.anSig, lStartRec, anSig, 0, nNum)
        Array.Copy(oPC.anLongScore, lStartRec, anLongScore, 0, nNum)
        Array.Copy(oPC.anShortScore, lStartRec, anShortScore, 0, nNum)
        Return nNum
    End Function

    Public Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer Implements INSVotingSignals.VotedSignalsSource
        ' The source list has its own length, set by SetVoteLineSource.
        asSource = CType(PC(nPeriodicity, nCompression).asSource.Clone, String())
        Return asSource.Length
    End Function

    ''' <summary>
    ''' A vote line of nNumRec records with the lNumSignals signals at their records and no signal
    ''' elsewhere; the score arrays may be Nothing.
    ''' </summary>
    Public Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) Implements INSVotingSignals.SetVoteLine
        Dim oPC As CPC = PC(nPeriodicity, nCompression)
        Dim nRec As Integer

        ' The previous vote line is discarded. Fresh arrays are used, so nothing is shared with
        ' the caller, and every record not named in anRec is left zero with zero scores.
        oPC.anSig = New Integer(nNumRec - 1) {}
        oPC.anLongScore = New Short(nNumRec - 1) {}
        oPC.anShortScore = New Short(nNumRec - 1) {}
        ' anRec need not be sorted. When a record appears twice, the later entry wins.
        For i As Integer = 0 To lNumSignals - 1
            nRec = anRec(i)
            ' Records outside 0..nNumRec-1 are skipped without error. With nNumRec=5 and
            ' anRec={1,7}, only record 1 is written.
            If nRec >= 0 And nRec < nNumRec Then
                oPC.anSig(nRec) = anSig(i)
                ' A score array shorter than the signals leaves the remaining records at zero.
                If anLongScore IsNot Nothing AndAlso i < anLongScore.Length Then oPC.anLongScore(nRec) = anLongScore(i)
                If anShortScore IsNot Nothing AndAlso i < anShortScore.Length Then oPC.anShortScore(nRec) = anShortScore(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Writes lNumRec records from lStartRec, lengthening the vote line as needed.
    ''' </summary>
    Public Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) Implements INSVotingSignals.SetVoteLineRange
        Dim oPC As CPC = PC(nPeriodicity, nCompression)

        ' Grows all three arrays together, so they stay the same length; the line is never
        ' shortened. Growing from 4 records with start 6 and 2 records gives 8 records, with
        ' records 4 and 5 left zero. Unlike SetVoteLine, all three input arrays must exist and
        ' hold at least lNumRec entries.
        If oPC.anSig.Length < lStartRec + lNumRec Then
            ReDim Preserve oPC.anSig(lStartRec + lNumRec - 1)
            ReDim Preserve oPC.anLongScore(lStartRec + lNumRec - 1)
            ReDim Preserve oPC.anShortScore(lStartRec + lNumRec - 1)
        End If
        Array.Copy(anSig, 0, oPC.anSig, lStartRec, lNumRec)
        Array.Copy(anLongScore, 0, oPC.anLongScore, lStartRec, lNumRec)
        Array.Copy(anShortScore, 0, oPC.anShortScore, lStartRec, lNumRec)
    End Sub

    Public Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String) Implements INSVotingSignals.SetVoteLineSource
        ' Stores a copy of the first lNumSignals entries, so later changes by the caller do not
        ' reach it.
        Dim asCopy(lNumSignals - 1) As String
        Array.Copy(asSource, asCopy, lNumSignals)
        PC(nPeriodicity, nCompression).asSource = asCopy
    End Sub

    Public Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer) Implements INSVotingSignals.AddSystem
        Dim oTrack As New CTrack

        oTrack.sSystem = sSystem
        oTrack.bPassed = bPassed
        oTrack.bForced = bForced
        oTrack.lColor = lColor
        ' Take copies, so the track does not share the caller's arrays. Adding the same system
        ' again adds a second track, which also votes.
        oTrack.anSig = anSig.Take(lNumSignals).ToArray
        oTrack.anRec = anRec.Take(lNumSignals).ToArray
        ' The order of addition is the track index used by TrackSignals, UpdateTrackIndex and the
        ' track statistics.
        PC(nPeriodicity, nCompression).colTracks.Add(oTrack)
    End Sub

    ''' <summary>
    ''' A track of one signal per record from lStartRec.
    ''' </summary>
    Public Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer) Implements INSVotingSignals.AddSystemRange
        ' Signal i is placed at record lStartRec+i. Start 10 with 3 records gives records 10, 11
        ' and 12, so each entry of anSig becomes a signal of its own.
        AddSystem(nPeriodicity, nCompression, sSystem, bPassed, bForced, lColor, lNumRec, anSig, Enumerable.Range(lStartRec, lNumRec).ToArray)
    End Sub

    Public Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumTracks
        Return PC(nPeriodicity, nCompression).colTracks.Count
    End Function

    ''' <summary>
    ''' A track is of the timeframe it is kept under. Returns its number of signals.
    ''' </summary>
    Public Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer Implements INSVotingSignals.TrackSignals
        ' An index outside the track list throws from the List indexer.
        Dim oTrack As CTrack = PC(nPeriodicity, nCompression).colTracks(nIndex)

        sSystemName = oTrack.sSystem
        bPassed = oTrack.bPassed
        bForced = oTrack.bForced
        ' Tracks keep no timeframe of their own, so the one they are kept under is reported.
        nSystemPeriodicity = nPeriodicity
        nSystemCompression = nCompression
        anSig = CType(oTrack.anSig.Clone, Integer())
        anRec = CType(oTrack.anRec.Clone, Integer())
        lColor = oTrack.lColor
        Return anSig.Length
    End Function

    ''' <summary>
    ''' The track's position on each record of the range; returns lNumRec.
    ''' </summary>
    Public Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer Implements INSVotingSignals.TrackSignalsRange
        Dim anRec() As Integer = Nothing

        ' Called for the name, flags and color. Its signal and record arrays are discarded, and
        ' anSig is replaced by the per-record positions.
        TrackSignals(nPeriodicity, nCompression, nIndex, sSystemName, bPassed, bForced, nSystemPeriodicity, nSystemCompression, anSig, anRec, lColor)
        anSig = TrackPositions(PC(nPeriodicity, nCompression).colTracks(nIndex), lStartRec, lNumRec)
        Return lNumRec
    End Function

    ''' <summary>
    ''' Sets the flags of the track at nIndex when it is sSystem's.
    ''' </summary>
    Public Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean) Implements INSVotingSignals.UpdateTrackIndex
        Dim oTrack As CTrack = PC(nPeriodicity, nCompression).colTracks(nIndex)
        ' A name that does not match leaves the track unchanged and raises no error.
        If oTrack.sSystem <> sSystem Then Exit Sub
        oTrack.bPassed = bPassed
        oTrack.bForced = bForced
    End Sub

    Public Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSVotingSignals.ClearTracks
        ' The vote line is left in place; a later Vote with no tracks also leaves it.
        PC(nPeriodicity, nCompression).colTracks.Clear()
    End Sub

    Public Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean) Implements INSVotingSignals.SetVotedFilter
        Dim oPC As CPC = PC(nPeriodicity, nCompression)
        ' Copies the first lNumRec flags of each array.
        oPC.abLong = abLong.Take(lNumRec).ToArray
        oPC.abShort = abShort.Take(lNumRec).ToArray
    End Sub

    Public Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer Implements INSVotingSignals.VotedFilter
        Dim oPC As CPC = PC(nPeriodicity, nCompression)
        abLong = CType(oPC.abLong.Clone, Boolean())
        abShort = CType(oPC.abShort.Clone, Boolean())
        ' Returns the long array's length; the short array's length can differ.
        Return abLong.Length
    End Function

    Public Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean) Implements INSVotingSignals.AddFilter
        Dim oFilter As New CFilter
        oFilter.sName = sName
        oFilter.sShortName = sShortName
        oFilter.abLong = abLong.Take(lNumRec).ToArray
        oFilter.abShort = abShort.Take(lNumRec).ToArray
        PC(nPeriodicity, nCompression).colFilters.Add(oFilter)
    End Sub

    Public Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumFilters
        Return PC(nPeriodicity, nCompression).colFilters.Count
    End Function

    Public Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer Implements INSVotingSignals.TrackFilter
        Dim oFilter As CFilter = PC(nPeriodicity, nCompression).colFilters(nIndex)
        sFilterName = oFilter.sName
        sFilterShortName = oFilter.sShortName
        abLong = CType(oFilter.abLong.Clone, Boolean())
        abShort = CType(oFilter.abShort.Clone, Boolean())
        Return abLong.Length
    End Function

    Public Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSVotingSignals.ClearFilters
        PC(nPeriodicity, nCompression).colFilters.Clear()
    End Sub

    Public Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumOrders
        Return PC(nPeriodicity, nCompression).atOrders.Length
    End Function

    Public Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer Implements INSVotingSignals.GetOrders
        atOrders = CType(PC(nPeriodicity, nCompression).atOrders.Clone, COrderStrategy())
        Return atOrders.Length
    End Function

    Public Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy) Implements INSVotingSignals.SetOrders
        PC(nPeriodicity, nCompression).atOrders = atOrders.Take(lNumOrders).ToArray
    End Sub

    ''' <summary>
    ''' The orders stay in memory: the profile holds no orders table to write them to.
    ''' </summary>
    Public Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings) Implements INSVotingSignals.SaveOrders
    End Sub

    ''' <summary>
    ''' The statistics of the vote on record lRec (see StatsAt), with the date of lBegBT as the
    ''' backtest's beginning.
    ''' </summary>
    Public Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings) Implements INSVotingSignals.CalcVotedStatistics
        ' StatsAt replaces the whole structure, so values given earlier through SetVotedStatistics
        ' are lost.
        Dim oPC As CPC = PC(nPeriodicity, nCompression)
        oPC.tStats = StatsAt(oPC, lRec)
        ' The begin date is set only for a record inside oDP; otherwise it keeps the default value
        ' from StatsAt.
        If lBegBT >= 0 And lBegBT < oDP.NumRec Then oPC.tStats.dBTBeginDate = oDP.Date(lBegBT)
    End Sub

    Public Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS) Implements INSVotingSignals.SetVotedStatistics
        ' Stored as given, replacing any calculated statistics.
        PC(nPeriodicity, nCompression).tStats = tStats
    End Sub

    Public Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS) Implements INSVotingSignals.VotedStatistics
        tStats = PC(nPeriodicity, nCompression).tStats
    End Sub

    ''' <summary>
    ''' The statistics of the vote on the record of dDate in oDP.
    ''' </summary>
    Public Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS) Implements INSVotingSignals.SignalStatistics
        ' The record comes from oDP's date lookup. Any result outside the vote line gives the
        ' novs_none statistics.
        tStats = StatsAt(PC(nPeriodicity, nCompression), oDP.FindRecordByDate(dDate))
    End Sub

    Public Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer) Implements INSVotingSignals.CalcTrackStatistics
        ' Always throws, so no caller can get track statistics calculated here.
        Throw New NotSupportedException("The voting engine computes no profit statistics of a track.")
    End Sub

    Public Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats) Implements INSVotingSignals.SetTrackStatistics
        ' The dBTEndDate parameter then overwrites whatever end date tSysStats carried.
        PC(nPeriodicity, nCompression).colTracks(nIndex).tStats = tSysStats
        PC(nPeriodicity, nCompression).colTracks(nIndex).tStats.dBTEndDate = dBTEndDate
    End Sub

    Public Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats) Implements INSVotingSignals.TrackStatistics
        tStats = PC(nPeriodicity, nCompression).colTracks(nIndex).tStats
    End Sub

    Public Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean) Implements INSVotingSignals.ConvertTracks
        Throw New NotSupportedException("The voting engine does not convert signals between timeframes.")
    End Sub

    Public Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean) Implements INSVotingSignals.ConvertFilters
        Throw New NotSupportedException("The voting engine does not convert signals between timeframes.")
    End Sub

    Public Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean) Implements INSVotingSignals.ConvertVoteLine
        Throw New NotSupportedException("The voting engine does not convert signals between timeframes.")
    End Sub

    ''' <summary>
    ''' Setting a smaller number drops the child signals past it; a larger one adds none.
    ''' </summary>
    Public Property NumChildSignals() As Integer Implements INSVotingSignals.NumChildSignals
        Get
            Return mcolChildren.Count
        End Get
        Set(ByVal Value As Integer)
            ' Setting 5 children to 2 removes the children at indices 2 to 4. Setting an equal or
            ' larger value changes nothing; a negative value makes RemoveRange throw.
            If Value < mcolChildren.Count Then mcolChildren.RemoveRange(Value, mcolChildren.Count - Value)
        End Set
    End Property

    Public ReadOnly Property ChildSignals(ByVal nIndex As Integer) As INSVotingSignals Implements INSVotingSignals.ChildSignals
        Get
            Return mcolChildren(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' No signals of other timeframes are aligned with these.
    ''' </summary>
    Public Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer Implements INSVotingSignals.GetAlignedSignals
        ' An empty array, not Nothing, so callers can read its Length.
        aoAlignedSignals = New INSVotingSignals() {}
        Return 0
    End Function

    ''' <summary>
    ''' These signals for an empty name or their own UniqueId (in any case), else the child signals
    ''' of that UniqueId; Nothing when there are none.
    ''' </summary>
    Public Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals Implements INSVotingSignals.GetSignals
        ' Len treats Nothing as zero length, so Nothing also returns these signals. Children are
        ' matched only on their own UniqueId; their children are not searched.
        If Len(sUniqueId) = 0 OrElse String.Equals(sUniqueId, msUniqueId, StringComparison.OrdinalIgnoreCase) Then Return Me
        For Each oChild As INSVotingSignals In mcolChildren
            If String.Equals(sUniqueId, oChild.UniqueId, StringComparison.OrdinalIgnoreCase) Then Return oChild
        Next
        Return Nothing
    End Function

    Public Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals Implements INSVotingSignals.GetStrategySignals
        ' The same lookup as GetSignals.
        Return GetSignals(sUniqueId)
    End Function

    ''' <summary>
    ''' Adds to oSignals the tracks, the vote line (with its sources and statistics) and the filters
    ''' of every timeframe, as the flags choose.
    ''' </summary>
    Public Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean) Implements INSVotingSignals.CopyTo
        ' Every timeframe entry is copied, including empty ones created by earlier lookups. Tracks
        ' and filters are appended to oSignals, while the vote line, its sources, its statistics
        ' and the voted filter are handed over through the target's setters.
        For Each oEntry As KeyValuePair(Of Tuple(Of enuPeriodicity, Short), CPC) In mcolPCs
            Dim nPeriodicity As enuPeriodicity = oEntry.Key.Item1
            Dim nCompression As Short = oEntry.Key.Item2
            Dim oPC As CPC = oEntry.Value
            If bTracks Then
                For Each oTrack As CTrack In oPC.colTracks
                    ' These are the stored arrays themselves; a CVotingSignals target copies them
                    ' in AddSystem.
                    oSignals.AddSystem(nPeriodicity, nCompression, oTrack.sSystem, oTrack.bPassed, oTrack.bForced, oTrack.lColor, oTrack.anSig.Length, oTrack.anSig, oTrack.anRec)
                Next
            End If
            If bVote Then
                ' The vote line goes out with records 0..n-1, one signal per record.
                oSignals.SetVoteLine(nPeriodicity, nCompression, oPC.anSig.Length, oPC.anSig.Length, oPC.anSig, Enumerable.Range(0, oPC.anSig.Length).ToArray, oPC.anLongScore, oPC.anShortScore)
                oSignals.SetVoteLineSource(nPeriodicity, nCompression, oPC.asSource.Length, oPC.asSource)
                oSignals.SetVotedStatistics(nPeriodicity, nCompression, oPC.tStats)
            End If
            If bFilters Then
                For Each oFilter As CFilter In oPC.colFilters
                    oSignals.AddFilter(nPeriodicity, nCompression, oFilter.sName, oFilter.sShortName, oFilter.abLong.Length, oFilter.abLong, oFilter.abShort)
                Next
                ' The voted filter is copied even when the timeframe has no named filters. The
                ' long array's length is used as the count for both arrays.
                oSignals.SetVotedFilter(nPeriodicity, nCompression, oPC.abLong.Length, oPC.abLong, oPC.abShort)
            End If
        Next
    End Sub

    Public Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean) Implements INSVotingSignals.Merge
        ' Always throws; merging is not done here.
        Throw New NotSupportedException("The voting engine does not merge signals.")
    End Sub

#End Region

End Class
