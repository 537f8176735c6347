Option Strict On
Option Explicit On

''' <summary>
''' The sub-lists or the start lists of a symbol list, in the order they were added.
''' </summary>
Public Class CSymbolListCollection
    Inherits Generic.List(Of CSymbolList)

    Public Sub AddList(ByVal oList As CSymbolList)
        Add(oList)
    End Sub

End Class
