' Declares a COM-visible handle for polling, reading the result of, or cancelling a pending
' operation.
Imports System.Runtime.InteropServices

<Guid("377B07B9-CD8F-4DFD-94CC-F37A05DE0AE5")> Public Interface IOTProcess
    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult() As Object
    ReadOnly Property PercentDone() As Short
End Interface
