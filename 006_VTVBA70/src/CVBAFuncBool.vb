Option Strict On
Option Explicit On

''' <summary>
''' A Boolean rule (a trade plan condition's script) compiled by the VBA script host and loaded
''' from its file. The host is not part of this program, so no rule is loaded: GetBooleanData
''' fills no results and returns False.
''' </summary>
Public Class CVBAFuncBool
    Implements IDisposable

    Public Sub New(ByVal sFunctionPath As String)
    End Sub

    Public Function GetBooleanData(ByVal oDP As VTBase70.CNSDPBase, ByVal nStartRec As Integer, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abResults() As Boolean) As Boolean
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
