Option Strict Off
Option Explicit On

''' <summary>
''' Signal statistics of a strategy or of a group of strategies on one bar.
''' </summary>
Public Structure TSTATS
    Public sig As Integer
    Public sigOP As Integer
    Public lGSig As Integer
    Public fGSigCount As Single
    Public adv As Short
    Public sStrategy As String
    Public DaysInSig As Integer
    Public dBTBeginDate As Date
End Structure

''' <summary>
''' novs_none marks a statistic that holds no voted signal.
''' </summary>
Public Enum enuVotingSignals
    novs_none = -1
End Enum
