' Declares the COM-visible sink a running process reports into. It carries a major status text,
' overall and minor percentages, done, canceled and cancelable flags, and error messages. It also
' exposes controls to cancel the process, pause the queue or data server, yield through DoEvents,
' and record timing and debug statistics.
Imports System.Runtime.InteropServices

<Guid("393CF75B-31D2-455A-A11D-1C04055E7CD4")> Public Interface IOTProcessStatus
    Sub ProcessError(ByVal sErrorMessage As String)
    Property ProcessMajor() As String
    Property ProcessPercent() As Single
    Property ProcessMinorPercent() As Single
    Property ProcessIsDone() As Boolean
    Property ProcessIsCanceled() As Boolean
    Property ProcessIsCancelable() As Boolean
    Sub CancelProcess()
    Property GameSymbol() As String
    Sub PauseQueue(ByVal bPause As Boolean)
    Sub DoEvents(ByVal bPauseQueue As Boolean)
    Sub PauseDataServer(ByVal bPause As Boolean)
    Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer)
    Sub PatternsTime(ByVal nNumMiliSeconds As Integer)
    Sub DebugStats(ByVal sStats As String)
    Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer)
End Interface
