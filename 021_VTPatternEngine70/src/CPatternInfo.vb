Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' The chart patterns read out on one bar of a symbol: name, direction, strength and the date
''' each pattern was found.
''' </summary>
Public Class CPatternInfo
    Private matPatterns() As TypePatternInfo = New TypePatternInfo() {}

    ''' <summary>
    ''' The array itself is returned, not a copy.
    ''' </summary>
    Public Function GetPatternCollection() As TypePatternInfo()
        Return matPatterns
    End Function

    Friend Sub SetPatternCollection(ByVal atPatterns() As TypePatternInfo)
        matPatterns = atPatterns
    End Sub

    ''' <summary>
    ''' The latest date among the patterns of at least this strength, or Date.MinValue when there
    ''' is none. enuPatternPowerToolbarDefined (-1) counts every pattern.
    ''' </summary>
    Public Function FinalDate(ByVal nPatternPower As enuPatternPower) As Date
        Dim dFinal As Date
        For Each tPattern As TypePatternInfo In matPatterns
            If tPattern.nStrength >= nPatternPower AndAlso tPattern.dDate > dFinal Then dFinal = tPattern.dDate
        Next
        Return dFinal
    End Function
End Class
