Option Strict On
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <summary>
''' A criteria rule of a symbol list. A fundamental range rule tests the field FieldShortName of the
''' symbols database against LowerValue and UpperValue (numbers, or percentages of the field's
''' spread over the symbols with IsUsingPercentage); goFundamentalScans.ParseScript turns it into
''' SQLText, a condition on [Symbols]. A technical formula rule holds its formula in RuleText, run by
''' the script host in Timeframe on the symbol Symbol names (each symbol of the list when empty).
''' SymbolCount is the number of symbols that passed it and the rules before it at the last
''' evaluation.
''' </summary>
Public Class CCriteriaRule

    Public Property CriteriaRuleType As enuCriteriaRuleType
    Public Property FieldShortName As String = ""
    Public Property LowerValue As String = ""
    Public Property UpperValue As String = ""
    Public Property IsUsingPercentage As Boolean
    Public Property RuleText As String = ""
    Public Property Symbol As String = ""
    Public Property Timeframe As New CPeriod
    Public Property SQLText As String = ""
    Public Property SymbolCount As Integer

    ''' <summary>
    ''' A blank rule on daily bars.
    ''' </summary>
    Public Sub New()
        Timeframe.Initialize(enuPeriodicity.enuPeriodDaily, 1)
    End Sub

End Class
