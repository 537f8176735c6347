' Declares the COM contract for querying initialised and exiting state through ByRef flags,
' closing by an enumShutdownMethod, and running smoke or full tests. The tests return a Boolean
' and report a message and a Single run time through ByRef arguments.
Imports System.Runtime.InteropServices

<Guid("A83B538F-1535-41c5-BAC4-881D30985052")> _
Public Interface IVTWalkForward
    '***************************************************************************************
    'METHODS
    Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean)
    Sub CloseVT(ByVal nMethod As enumShutdownMethod)
    Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
    Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean
    '***************************************************************************************

End Interface
