' Repeats the IOTProcess members and adds a StatusMessage string. It is a separate interface with
' its own COM GUID rather than one inheriting from IOTProcess.
Imports System.Runtime.InteropServices

<Guid("AFB7723F-9259-41A4-A670-4956DC624B9D")> Public Interface IOTProcessV2
    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult() As Object
    ReadOnly Property PercentDone() As Short
    ReadOnly Property StatusMessage() As String
End Interface
