' Holds fixed project naming strings: a display name, a short name, a namespace and a key file
' path.
Option Strict Off
Option Explicit On

Friend Module modMain

    Friend Const PROJECT_NAME As String = "Trade Plan Engine Library"
    Friend Const PROJECT_NAME_SHORT As String = "TradePlanEngine"
    Friend Const PROJECT_NAMESPACE As String = "VTTradePlanEngine70"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "V:\VB60\Dlls\TradePlanEngine.snk"


End Module
