' Holds one symbol's pattern-analysis output: identifying details fixed at construction, a
' replaceable array of pattern results, and a table of per-pattern statistics keyed by pattern
' name. SaveAnalysisStats creates or updates the entry for a name, GetStatInfo reads its two dates
' back through ByRef arguments, DeleteStat removes it, and Statistics exposes the stored entries.
' Name lookups use the Hashtable's default string equality, so they are case-sensitive.
Option Strict On
Option Explicit On

Friend Class CPatternResult
    Private mnSymbolIndex As Integer
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As VTBase70.enuSymbolType
    Private mnPeriodicity As VTBase70.enuPeriodicity
    Private mnCompression As Short
    Private matResults() As VTBase70.CPatternBase.TypePatternResult
    Private mcolStats As Hashtable

    Public Sub New(ByVal nSymbolIndex As Integer, ByVal sSymbol As String,
                   ByVal sCountry As String, ByVal sExchange As String,
                   ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nPeriodicity As VTBase70.enuPeriodicity,
                   ByVal nCompression As Short, ByVal atResults() As VTBase70.CPatternBase.TypePatternResult,
                   ByVal nNumPatterns As Integer)
        mnSymbolIndex = nSymbolIndex
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        ' nNumPatterns only sets the table's initial capacity; more names can still be added, and
        ' a negative value makes the constructor throw.
        mcolStats = New Hashtable(nNumPatterns)
        ' The array reference is kept as given, so later changes the caller makes to its elements
        ' show through Results.
        matResults = atResults
    End Sub

    Public ReadOnly Property SymbolIndex() As Integer
        Get
            Return mnSymbolIndex
        End Get
    End Property

    Public ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Public ReadOnly Property SymbolType() As VTBase70.enuSymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public ReadOnly Property Periodicity() As VTBase70.enuPeriodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short
        Get
            Return mnCompression
        End Get
    End Property

    Public Property Results() As VTBase70.CPatternBase.TypePatternResult()
        Get
            Return matResults
        End Get
        Set(ByVal tResults As VTBase70.CPatternBase.TypePatternResult())
            matResults = tResults
        End Set
    End Property

    Public ReadOnly Property Statistics() As System.Collections.ICollection
        Get
            ' Values is a live view of the table, so enumerating it while SaveAnalysisStats adds a
            ' new name makes the enumeration throw.
            Return mcolStats.Values
        End Get
    End Property

    Public Sub SaveAnalysisStats(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dAnalysisDate As Date)
        Dim CurrentStat As CPatternStatistic

        ' Hashtable returns Nothing for a missing key instead of throwing, which is how a
        ' first-time pattern name is detected below.
        CurrentStat = CType(mcolStats.Item(sPatternName), CPatternStatistic)

        If CurrentStat Is Nothing Then
            'add new one
            mcolStats.Add(sPatternName, New CPatternStatistic(sPatternName, dLastBarDate, dAnalysisDate))
        Else
            'update settings of current one
            CurrentStat.LastBarDate = dLastBarDate
            CurrentStat.LastAnalyzed = dAnalysisDate
        End If
    End Sub

    Public Sub DeleteStat(sPatternName As String)

        ' Removing a name that has no entry does nothing.
        mcolStats.Remove(sPatternName)

    End Sub


    Public Function GetStatInfo(ByVal sPatternName As String, ByRef dLastBarDate As Date, ByRef dLastAnalyzed As Date) As Boolean
        Dim CurrentStat As CPatternStatistic

        CurrentStat = CType(mcolStats.Item(sPatternName), CPatternStatistic)

        If CurrentStat Is Nothing Then
            ' CDate(Nothing) yields the default Date value, so callers must rely on the False
            ' return, not the dates, to tell that no entry exists.
            dLastBarDate = CDate(Nothing)
            dLastAnalyzed = CDate(Nothing)
            Return False
        Else
            dLastBarDate = CurrentStat.LastBarDate
            dLastAnalyzed = CurrentStat.LastAnalyzed
            Return True
        End If
    End Function
End Class
