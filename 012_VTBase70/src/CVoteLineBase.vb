Option Strict Off
Option Explicit On

''' <summary>
''' Base of the vote lines that an indicator's Plot receives with the voted signals.
''' </summary>
Public MustInherit Class CVoteLineBase
    Implements INSVoteLine

    ''' <summary>
    ''' A subclass must supply all five members; each takes the periodicity and compression that
    ''' choose which series of signals it reports on.
    ''' </summary>
    Public MustOverride Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVoteLine.NumVotedSignals
    ''' <summary>
    ''' The subclass fills the ByRef arrays anSig, anRec, anLongScore and anShortScore, and sets the
    ''' Integer result itself.
    ''' </summary>
    Public MustOverride Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVoteLine.VotedSignals
    Public MustOverride Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVoteLine.NumOrders
    ''' <summary>
    ''' The subclass fills atOrders and sets the Integer result; NumOrders is a separate member.
    ''' </summary>
    Public MustOverride Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer Implements INSVoteLine.GetOrders
    ''' <summary>
    ''' Returns its results only through the ByRef TSTATS structure.
    ''' </summary>
    Public MustOverride Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS) Implements INSVoteLine.VotedStatistics

End Class
