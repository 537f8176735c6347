Option Explicit On
 
''' <summary>
''' Callback for clients of an analysis. It is told about votes and about the changes listed in
''' enuAnalysisChangedType.
''' </summary>
<System.Runtime.InteropServices.Guid("006FC9C8-35C1-451C-BB1A-63044BD0635A")> Public Interface IOTAnalyzeNotify

    #Region "Enumeration of Analysis Changed Message Types"
    ''' <summary>
    ''' The values default to 0, 1, 2 and 3 in declaration order. Inserting a member renumbers every
    ''' member after it.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("732541E1-6D9C-47BA-96F2-694816ED8E65")> Enum enuAnalysisChangedType
        enuAnalysis_SeizePtrUsage
        enuAnalysis_PtrChanged
        enuAnalysis_StatusChanged
        SignalsPC
    End Enum
    #End Region

    ''' <summary>
    ''' The timeframe arrives as a periodicity and compression pair on every notification.
    ''' </summary>
    Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    'Used to advise analysis component client what happened in the analysis process
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String

End Interface
