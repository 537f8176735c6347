Option Strict On
Option Explicit On

''' <summary>
''' The criteria rules of a symbol list, in the order they apply.
''' </summary>
Public Class CCriteriaRuleCollection
    Inherits Generic.List(Of CCriteriaRule)
End Class
