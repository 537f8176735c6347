Option Strict On
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <summary>
''' The strategies the analysis votes with, the timeframes (periods) it runs on and which of them
''' each strategy is enabled for, and the strategy whose signals are shown.
''' </summary>
Public Class CStrategyManager
    Private masStrategies As New List(Of String)
    Private maoPeriods As New List(Of CPeriod)
    Private mcolTimeFrames As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The strategy whose signals the watchlists and the map show; empty when none is chosen.
    ''' </summary>
    Public Property BestStrategy As String = ""

    Public ReadOnly Property NumStrategies() As Integer
        Get
            Return masStrategies.Count
        End Get
    End Property

    Public ReadOnly Property Strategy(ByVal nIndex As Integer) As String
        Get
            Return masStrategies(nIndex)
        End Get
    End Property

    Public ReadOnly Property NumPeriods() As Integer
        Get
            Return maoPeriods.Count
        End Get
    End Property

    Public ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod
        Get
            Return maoPeriods(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Names compare without regard to case.
    ''' </summary>
    Public Function StrategyLoaded(ByVal sStrategy As String) As Boolean
        Return mcolTimeFrames.ContainsKey(If(sStrategy, ""))
    End Function

    Public Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim asKeys As List(Of String) = Nothing
        Return mcolTimeFrames.TryGetValue(If(sStrategy, ""), asKeys) AndAlso asKeys.Contains(CPeriod.FieldPrefix(nPeriodicity, nCompression))
    End Function

    ''' <summary>
    ''' Loads a strategy enabled for the given timeframes; a timeframe not yet among the periods is
    ''' added to them. Loading a strategy again replaces its timeframes.
    ''' </summary>
    Public Sub AddStrategy(ByVal sStrategy As String, ByVal ParamArray aoPeriods() As CPeriod)
        Dim asKeys As New List(Of String)
        For Each oPeriod As CPeriod In aoPeriods
            Dim sKey As String = CPeriod.FieldPrefix(oPeriod.Periodicity, oPeriod.Compression)
            asKeys.Add(sKey)
            If Not maoPeriods.Exists(Function(o) CPeriod.FieldPrefix(o.Periodicity, o.Compression) = sKey) Then maoPeriods.Add(oPeriod)
        Next
        If Not mcolTimeFrames.ContainsKey(sStrategy) Then masStrategies.Add(sStrategy)
        mcolTimeFrames(sStrategy) = asKeys
    End Sub
End Class
