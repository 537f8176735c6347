''' <summary>
''' Holds assembly-wide name constants and two shared Friend globals, which stay Nothing until
''' something assigns them.
''' </summary>
Friend Module modMain

    Friend Const PROJECT_NAME_SHORT As String = "ReportingEngine"
    Friend Const PROJECT_NAMESPACE As String = "VTReportingEngine70"

    Friend Const ALLSTRATEGIES As String = "All Strategies"

    Friend goReportingEngineLib As CReportingEngineLib
    Friend goSecurity As CSecurity

End Module
