''' <summary>
''' Names the project, its short name and namespace, and the log file as constants.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "Money Zone Two Library"
    Friend Const PROJECT_NAME_SHORT As String = "MoneyZone2"
    Friend Const PROJECT_NAMESPACE As String = "VTMoneyZone270"
    Friend Const LOGFILE As String = "VisualTrader.log"
End Module
