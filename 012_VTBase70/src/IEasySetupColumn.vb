' Declares a column with a settable ordinal and timeframe, whose GetColor returns a Boolean and
' passes back a rule and a colour index by reference.
Imports System.Runtime.InteropServices

<Guid("8E61BC6F-59D9-4a49-B740-AE42DD20F96C")> _
Public Interface IEasySetupColumn
    Property Ordinal() As Integer
    Property Timeframe() As Integer

    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, _
                        ByRef nRuleTriggered As Integer, _
                        ByRef nColorIndex As Integer) As Boolean

End Interface
