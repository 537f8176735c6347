' Collects string constants, visible only inside this assembly, that name the project, its
' namespace and its log file.
Option Explicit On 
Option Strict On

Friend Module modMain
		
	Friend Const PROJECT_NAME As String = "MoneyZone"
	Friend Const PROJECT_NAME_SHORT As String = "MoneyZone"
	Friend Const PROJECT_NAMESPACE As String = "VTMoneyZone70"
	
	''' <summary>
	''' A bare file name with no folder part.
	''' </summary>
	Friend Const LOGFILE As String = "VisualTrader.log"
	
End Module
